/// <summary>
/// Converts temperatures between Celsius and seven other scales in both directions and gives each
/// scale's unit symbol. Each conversion goes through Celsius, so going from Fahrenheit to Kelvin
/// takes ConvertToCelsius, then ConvertFromCelsius. All three methods throw ArgumentException for
/// any scale they do not list.
/// </summary>
public static class TemperatureConverter {
	public static double ConvertFromCelsius(TemperatureScale aTemperatureScale, double aValue) {
		switch (aTemperatureScale) {
			case TemperatureScale.Celsius :
				return aValue;
			case TemperatureScale.Delisle :
				// Delisle counts down from boiling: 100 °C is 0 °D and 0 °C is 150 °D.
				return (100.0 - aValue) * 3.0/2.0;
			case TemperatureScale.Fahrenheit :
				return aValue * 9.0/5.0 + 32;
			case TemperatureScale.Kelvin :
				return aValue + 273.15;
			case TemperatureScale.Newton :
				return aValue * 33.0/100.0;
			case TemperatureScale.Rankine :
				// 0 °C gives 273.15 × 9/5 = 491.67 °Ra, the offset ConvertToCelsius subtracts.
				return (aValue + 273.15) * 9.0/5.0;
			case TemperatureScale.Reaumur :
				return aValue * 4.0/5.0;
			case TemperatureScale.Romer :
				// Water freezes at 7.5 °Rø: 100 °C gives 52.5 + 7.5 = 60.
				return aValue * 21.0/40.0 + 7.5;
			default :
				throw new System.ArgumentException("Unsupported scale - " + aTemperatureScale);
		}
	}

	public static double ConvertToCelsius(TemperatureScale aTemperatureScale, double aValue) {
		switch (aTemperatureScale) {
			case TemperatureScale.Celsius :
				return aValue;
			case TemperatureScale.Delisle :
				return 100.0 - aValue * 2.0/3.0;
			case TemperatureScale.Fahrenheit :
				// 212 °F gives 180 × 5/9 = 100 °C.
				return (aValue - 32) * 5.0/9.0;
			case TemperatureScale.Kelvin :
				return aValue - 273.15;
			case TemperatureScale.Newton :
				return aValue * 100.0/33.0;
			case TemperatureScale.Rankine :
				return (aValue - 491.67) * 5.0/9.0;
			case TemperatureScale.Reaumur :
				return aValue * 5.0/4.0;
			case TemperatureScale.Romer :
				return (aValue - 7.5) * 40.0/21.0;
			default :
				throw new System.ArgumentException("Unsupported scale - " + aTemperatureScale);
		}
	}

	/// <summary>
	/// Kelvin is the one symbol without a degree sign.
	/// </summary>
	public static string GetUnitSymbol(TemperatureScale aTemperatureScale) {
		switch (aTemperatureScale) {
			case TemperatureScale.Celsius:
				return "°C";
			case TemperatureScale.Delisle:
				return "°D";
			case TemperatureScale.Fahrenheit:
				return "°F";
			case TemperatureScale.Kelvin:
				return "K";
			case TemperatureScale.Newton:
				return "°N";
			case TemperatureScale.Rankine:
				return "°Ra";
			case TemperatureScale.Reaumur:
				return "°Ré";
			case TemperatureScale.Romer:
				return "°Rø";
			default:
				throw new System.ArgumentException("Unsupported scale - " + aTemperatureScale);
		}

	}
}
