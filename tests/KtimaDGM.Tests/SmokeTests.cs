using Xunit;
namespace KtimaDGM.Tests { public class SmokeTests { [Fact] public void Runs() { Assert.True(true); } } }
