namespace KtimaDGM.Extensions
{
}
