/*
 * Loads icons and bitmaps embedded in an assembly by resource name, and converts HSV values to a
 * Color. Initialize must run first, because it sets the assembly and the two name prefixes. Every
 * later lookup joins one of those prefixes with a dot to the requested name. Each loaded object is
 * kept in a static dictionary, so repeat calls return the same instance.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;

using System.Windows.Forms;

public static class EmbeddedResources
{
    /// <summary>
    /// Set only by Initialize; until then any load fails here and surfaces as the wrapped not-found
    /// error.
    /// </summary>
    private static Assembly resourceAssembly;
    private static string iconNamespace;
    private static string imageNamespace;
	    
	    /// <summary>
	    /// Keyed by the full resource name, e.g. prefix "App.Images" and name "logo.png" give
	    /// "App.Images.logo.png".
	    /// </summary>
	    private static readonly Dictionary<string, Image> images = new Dictionary<string, Image>();
	    private static readonly Dictionary<string, Icon> icons = new Dictionary<string, Icon>();

	    public static void Initialize(Assembly assembly, string iconPrefix, string imagePrefix)
	    {
		    resourceAssembly = assembly;
		    iconNamespace = iconPrefix;
		    imageNamespace = imagePrefix;
	    }

	    public static Icon LoadIcon(string name)
	    {
		    try
		    {
			    string key = $"{iconNamespace}.{name}";
			    Icon icon;
                                // A cache hit returns the stored Icon without reading the assembly
                                // again.
                                if (!icons.TryGetValue(key, out icon))
			    {
				   var manifestResourceStream = resourceAssembly.GetManifestResourceStream(key);
				    if (manifestResourceStream == null)
				    {
					    throw new Exception(Localizer.GetString(2545, Localizer.GetString(2545, "Icon ")) + name + Localizer.GetString(2546, " not found."));
				    }
				    icon = new Icon(manifestResourceStream);
				    manifestResourceStream.Close();
				    icons[key] = icon;
	
			    }
			    return icon;
		    }
		    catch (Exception innerException)
		    {
			    // Any failure, including the missing-resource exception above, surfaces as this
			    // message with the cause attached.
			    throw new Exception(Localizer.GetString(2545, Localizer.GetString(2545, "Icon ")) + name + Localizer.GetString(2546, " not found."), innerException);
		    }
	    }

	    public static Image LoadImage(string name)
	    {
		    try
		    {
			    Image image;
			    // Without an image prefix, image loading is switched off and null is returned
			    // instead of an error.
			    if (imageNamespace == null)
			    {
				    image = null;

			    }
			    else
			    {
				    string key = $"{imageNamespace}.{name}";
				    Image cachedImage;
				    if (!images.TryGetValue(key, out cachedImage))
				    {
					    var manifestResourceStream = resourceAssembly.GetManifestResourceStream(key);
					    if (manifestResourceStream == null)
					    {
						    throw new Exception(Localizer.GetString(2547, Localizer.GetString(2547, "Image ")) + name + Localizer.GetString(2546, " not found."));
					    }
					    // A bitmap reads its stream as long as it lives: it gets a copy of its own.
					    var imageStream = new System.IO.MemoryStream();
					    manifestResourceStream.CopyTo(imageStream);
					    cachedImage = new Bitmap(imageStream);
					    manifestResourceStream.Close();
					    images[key] = cachedImage;
	
				    }
				    image = cachedImage;
	
			    }
			    return image;
		    }
		    catch (Exception innerException)
		    {
			    throw new Exception(Localizer.GetString(2547, Localizer.GetString(2547, "Image ")) + name + Localizer.GetString(2546, " not found."), innerException);
		    }


	    }

	    /// <summary>
	    /// Hue is in degrees, saturation runs from 0 to 1, and value is used directly as the 0–255
	    /// channel level.
	    /// </summary>
	    public static Color HsvToColor(double hue, double saturation, double value)
	    {
		    double red = 0.0;
		    double green = 0.0;
		    double blue = 0.0;
		    double p;
		    double q;
		    double t;
		    if (saturation == 0.0)
		    {
			    red = value;
			    green = value;
			    blue = value;

		    }
		    else
		    {
			    // 360 degrees is the same hue as 0; without this it would divide into sector 6,
			    // which no case below handles.
			    if (hue == 360.0)
			    {
				    hue = 0.0;

			    }
			    // Splits the hue into a 60-degree sector and the fraction within it, e.g. hue 90,
			    // saturation 1, value 255 gives sector 1, fraction 0.5, p 0 and q 127.5, so the
			    // truncated result is (127, 255, 0).
			    hue /= 60.0;
			    int sector = (int)hue;
			    double fraction = hue - sector;
			    p = value * (1.0 - saturation);
			    q = value * (1.0 - saturation * fraction);
			    t = value * (1.0 - saturation * (1.0 - fraction));
			    switch (sector)
			    {
			    case 0:
				    red = value;
				    green = t;
				    blue = p;

				    break;
			    case 1:
				    red = q;
				    green = value;
				    blue = p;

				    break;
			    case 2:
				    red = p;
				    green = value;
				    blue = t;

				    break;
			    case 3:
				    red = p;
				    green = q;
				    blue = value;

				    break;
			    case 4:
				    red = t;
				    green = p;
				    blue = value;

				    break;
			    case 5:
				    red = value;
				    green = p;
				    blue = q;

				    break;
			    }
		    }
		    return Color.FromArgb((int)red, (int)green, (int)blue);
	    }
}
