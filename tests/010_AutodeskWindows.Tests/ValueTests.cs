using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Autodesk.Windows;
using Autodesk.Windows.Forms;
using Xunit;

namespace AutodeskWindows.Tests
{
    public class ValueTests
    {
        [Fact]
        public void ScaleFactorScalesRestoresAndRounds()
        {
            var factor = new ScaleFactor(1.5);
            // Column widths, splitter and tree indents multiply and drop the fraction.
            Assert.Equal(37, 25 * factor);
            // Scale rounds away from zero; Restore undoes it.
            Assert.Equal(23, factor.Scale(15));
            Assert.Equal(16, factor.Scale(24, ScaleFactorAction.Restore));
            Assert.Equal(new Size(32, 32), new ScaleFactor2D(2, 2).Scale(new Size(64, 64), ScaleFactorAction.Restore));
            Assert.Equal(new Size(1, 1), new ScaleFactor(0.04).Scale(new Size(10, 10)).MakeSafe(1));
            Assert.True(factor > 1);
            Assert.True((ScaleFactor2D)ScaleFactor.One == ScaleFactor2D.One);
            Assert.False(new ScaleFactor2D(1, 1.5) == ScaleFactor2D.One);
        }

        [Fact]
        public void DpiGivesTheFactorBetweenScreenAndImage()
        {
            Assert.Equal(new ScaleFactor(1.5), new DpiValue(144).ToScaleFactor());
            Assert.Equal(new ScaleFactor(0.5), new DpiValue(96).ToScaleFactor(new DpiValue(192)));
            Assert.Equal(new ScaleFactor2D(1, 1.25), new DpiValue2D(new DpiValue(96), new DpiValue(120)).ToScaleFactor());
            Assert.Equal(new DpiValue(120), new DpiValue2D(new DpiValue(96), new DpiValue(120)).ToDpiValue());
        }

        [Fact]
        public void ComparersCountWholeUnitsAndRefuseEmptyValues()
        {
            var dpi = DpiValueComparer.Default;
            Assert.True(dpi.Equals(new DpiValue(191.9986), new DpiValue(192)));
            Assert.Equal(dpi.GetHashCode(new DpiValue(191.9986)), dpi.GetHashCode(new DpiValue(192)));
            Assert.False(DpiValue.Invalid.IsValid());
            Assert.False(new DpiValue2D(new DpiValue(96), new DpiValue(0)).IsValid(dpi));
            var highestFirst = new SortedSet<DpiValue>(new[] { 96, 192, 144 }.Select(d => new DpiValue(d)), dpi.ToReverse());
            Assert.Equal(new double[] { 192, 144, 96 }, highestFirst.Select(d => (double)d));

            Assert.True(SizeComparer.Default.Equals(new System.Windows.Size(16, 16), new System.Windows.Size(15.9999, 16)));
            Assert.False(SizeComparer.Default.IsValid(System.Windows.Size.Empty));
            Assert.False(SizeComparer.Default.IsValid(new System.Windows.Size(0, 16)));
        }
    }
}
