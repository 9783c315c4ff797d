using Xunit;

namespace Dalriza.Tests.Library
{
	public class AutoSizeDropDownButtonTests
	{
		[Fact]
		public void TheButtonFitsItsTextUpToTheWidthItIsGiven()
		{
			using (AutoSizeDropDownButton button = new AutoSizeDropDownButton())
			{
				button.Text = "A rather long caption for a small button, longer than it can show";
				button.Spring(150);
				Assert.False(button.AutoSize);
				Assert.Equal(150, button.Width);

				button.Text = "A";
				Assert.True(button.AutoSize);

				button.Spring(1000);
				Assert.True(button.AutoSize);
			}
		}
	}
}
