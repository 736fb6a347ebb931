/// <summary>
/// Numbered from 1 in the order of TemperatureConverter's switches, so the stored default
/// CurrentTempScale 1 is Celsius.
/// </summary>
public enum TemperatureScale
{
    Celsius = 1,
    Delisle,
    Fahrenheit,
    Kelvin,
    Newton,
    Rankine,
    Reaumur,
    Romer
}
