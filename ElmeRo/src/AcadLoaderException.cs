namespace ElmeRo
{
  using System;

  /// <summary>
  /// Exception in Acad Loader module with error code enum
  /// </summary>
  public class AcadLoaderException : Exception
  {
    private InstallationErrorCode ErrorCode { get; }

    public int ErrCode => (int)ErrorCode;

    public AcadLoaderException(InstallationErrorCode code) : base("Error: " + code) => ErrorCode = code;
  }
}
