namespace KtimaDGM
{
    /// <summary>
    /// Two errors are the same when they say the same.
    /// </summary>
    public class ErrorEqualityComparer
    {
        public bool Equals(Error x, Error y)
        {
            if (x == null || y == null)
                return x == y;
            return x.Message == y.Message;
        }
    }
}
