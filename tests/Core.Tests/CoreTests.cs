/*
 * Pins down conversion, colour and averaging results with fixed numbers. Each temperature scale at
 * 100 °C must convert there and back to six decimal places and give its symbol. HsvToColor is
 * checked at one hue in each 60-degree sector and at zero saturation. MeasurementTracker must
 * average only the latest health stored per key.
 */
using System.Drawing;
using Xunit;

public class TemperatureConverterTests
{
    [Theory]
    [InlineData(TemperatureScale.Celsius, 100.0, 100.0, "°C")]
    [InlineData(TemperatureScale.Delisle, 100.0, 0.0, "°D")]
    [InlineData(TemperatureScale.Fahrenheit, 100.0, 212.0, "°F")]
    [InlineData(TemperatureScale.Kelvin, 100.0, 373.15, "K")]
    [InlineData(TemperatureScale.Newton, 100.0, 33.0, "°N")]
    [InlineData(TemperatureScale.Rankine, 100.0, 671.67, "°Ra")]
    [InlineData(TemperatureScale.Reaumur, 100.0, 80.0, "°Ré")]
    [InlineData(TemperatureScale.Romer, 100.0, 60.0, "°Rø")]
    public void ConvertsBothWaysInEveryScale(TemperatureScale scale, double celsius, double expected, string symbol)
    {
        // Delisle runs backwards, (100 − C) × 3/2, so 100 °C gives 0; Newton gives 100 × 33/100 =
        // 33 and Rømer 100 × 21/40 + 7.5 = 60.
        Assert.Equal(expected, TemperatureConverter.ConvertFromCelsius(scale, celsius), 6);
        // Converting the expected value back must give 100 again, so each row checks both
        // directions.
        Assert.Equal(celsius, TemperatureConverter.ConvertToCelsius(scale, expected), 6);
        Assert.Equal(symbol, TemperatureConverter.GetUnitSymbol(scale));
    }

    [Fact]
    public void StoredDefaultScaleOneIsCelsius()
    {
        // A stored scale setting of 1 must read as Celsius.
        Assert.Equal(TemperatureScale.Celsius, (TemperatureScale)1);
    }

    [Fact]
    public void UnknownScaleIsRefused()
    {
        // The value 0 must throw ArgumentException rather than fall back to some scale.
        Assert.Throws<System.ArgumentException>(() => TemperatureConverter.ConvertFromCelsius((TemperatureScale)0, 1));
    }
}

public class EmbeddedResourcesTests
{
    [Theory]
    [InlineData(0, 255, 0, 0)]
    [InlineData(90, 127, 255, 0)]
    [InlineData(150, 0, 255, 127)]
    [InlineData(210, 0, 127, 255)]
    [InlineData(270, 127, 0, 255)]
    [InlineData(330, 255, 0, 127)]
    [InlineData(360, 255, 0, 0)]
    public void HsvToColorCoversEverySector(double hue, int red, int green, int blue)
    {
        // At hue 90 red is 255 × 0.5 = 127.5 and is expected as 127, so the fraction is cut off,
        // not rounded; hue 360 must give the same colour as 0.
        Assert.Equal(Color.FromArgb(red, green, blue), EmbeddedResources.HsvToColor(hue, 1.0, 255));
    }

    [Fact]
    public void NoSaturationGivesGrey()
    {
        Assert.Equal(Color.FromArgb(80, 80, 80), EmbeddedResources.HsvToColor(200, 0.0, 80));
    }
}

public class MeasurementTrackerTests
{
    [Fact]
    public void AveragesTheLastValueOfEachKey()
    {
        MeasurementTracker.StoreHealth("disk0", 30);
        MeasurementTracker.StoreHealth("disk1", 41);
        MeasurementTracker.StoreHealth("disk0", 40);
        // Only the latest value of each key counts: disk0's 30 is replaced by 40, and (40 + 41) /
        // 2 = 40.5 is expected as 40.
        Assert.Equal(40, MeasurementTracker.ComputeAverageHealth());
    }
}
