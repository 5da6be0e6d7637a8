/*
 * Runs one summer case through the helper's setters and CalcEnth, then checks that the
 * efficiencies fall between 1 and 100, that the pressure difference follows from the inputs, and
 * that the flute choice changes dPsa.
 */
using ECWModelHelper;
using Xunit;

public class ECWModelHelperTests
{
    private static IManagedInterface Summer(string flute)
    {
        IManagedInterface ecw = new CECWModelHelper();
        ecw.setHUMunits("grains");
        ecw.setHUMoa(100);
        ecw.setHUMra(60);
        ecw.setPoa(0);
        ecw.setPra(-2);
        ecw.setPurge(false);
        ecw.setFlute(flute);
        ecw.CalcEnth();
        return ecw;
    }

    [Fact]
    public void GettersReportTheCalculatedCase()
    {
        var ecw = Summer("E");
        Assert.InRange(ecw.getEffSens(), 1.0, 100.0);
        Assert.InRange(ecw.getEffLate(), 1.0, 100.0);
        Assert.InRange(ecw.getEffTotal(), 1.0, 100.0);
        // With Poa 0 and Pra -2, the expected value is 2 minus dPsa, compared to 9 decimal places.
        Assert.Equal(0 - -2 - ecw.getdPsa(), ecw.getDiffpres(), 9);
        Assert.NotEqual(ecw.getdPsa(), Summer("N").getdPsa());
        Assert.Equal("2019.11.15", ecw.getVersion());
    }
}
