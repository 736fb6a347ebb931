/*
 * Loads icons and images embedded as manifest resources in the assembly given to Initialize, and
 * converts HSV values to a Color. Initialize must run first, because both loaders build the
 * resource name from its prefix and read from its assembly. Each loaded object is kept in a cache
 * keyed by its full resource name, so later calls for the same name return the same instance. Any
 * failure during a load is rethrown as a single "not found" exception.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Drawing;

public static class EmbeddedResources
{
    /// <summary>
    /// A cached object is handed to every later caller, so disposing it in one place affects all
    /// the others.
    /// </summary>
    private static readonly Dictionary<string, Image> imageCache = new Dictionary<string, Image>();
    private static readonly Dictionary<string, Icon> iconCache = new Dictionary<string, Icon>();
    private static Assembly resourceAssembly;
    private static string iconNamespace;
    private static string imageNamespace;

    /// <summary>
    /// Only stores the values; nothing is checked until a load builds a name from the prefix and
    /// reads from the assembly.
    /// </summary>
    public static void Initialize(Assembly assembly, string iconPrefix, string imagePrefix)
    {
        resourceAssembly = assembly;
        iconNamespace = iconPrefix;
        imageNamespace = imagePrefix;
    }

    public static Icon LoadIcon(string name)
    {
        Icon icon;
        try
        {
            // With prefix "App.Icons" and name "save.ico", this looks up "App.Icons.save.ico".
            string resourceName = string.Format("{0}.{1}", iconNamespace, name);
            if (!iconCache.TryGetValue(resourceName, out icon))
            {
                Stream manifestResourceStream = resourceAssembly.GetManifestResourceStream(resourceName);
                if (manifestResourceStream == null)
                {
                    throw new Exception("Icon " + name + " not found.");
                }
                icon = new Icon(manifestResourceStream);
                manifestResourceStream.Close();
                iconCache[resourceName] = icon;
            }
        }
        catch (Exception ex)
        {
            // Any failure ends up here with this message and the cause as inner exception,
            // including the missing resource thrown above, a load before Initialize, and
            // unreadable icon data.
            throw new Exception("Icon " + name + " not found.", ex);
        }
        return icon;
    }

    public static Image LoadImage(string name)
    {
        Image image;
        try
        {
            string resourceName = string.Format("{0}.{1}", imageNamespace, name);
            if (!imageCache.TryGetValue(resourceName, out image))
            {
                Stream manifestResourceStream = resourceAssembly.GetManifestResourceStream(resourceName);
                if (manifestResourceStream == null)
                {
                    throw new Exception("Image " + name + " not found.");
                }
                // A bitmap reads its stream as long as it lives: it gets a copy of its own.
                MemoryStream imageStream = new MemoryStream();
                manifestResourceStream.CopyTo(imageStream);
                image = new Bitmap(imageStream);
                manifestResourceStream.Close();
                // The copied stream is not closed, because the cached bitmap keeps reading from
                // it.
                imageCache[resourceName] = image;
            }
        }
        catch (Exception ex)
        {
            throw new Exception("Image " + name + " not found.", ex);
        }
        return image;
    }

    /// <summary>
    /// Hue is in degrees and saturation a fraction. Value is already on the 0–255 scale, since the
    /// channels go to FromArgb without scaling.
    /// </summary>
    public static Color HsvToColor(double hue, double saturation, double value)
    {
        double red = 0.0;
        double green = 0.0;
        double blue = 0.0;
        if (saturation == 0.0)
        {
            // With no saturation the colour is a grey, and hue plays no part.
            red = (green = (blue = value));
        }
        else
        {
            // 360 degrees is the same hue as 0 and would otherwise give sector 6, which no case
            // handles.
            if (hue == 360.0)
            {
                hue = 0.0;
            }
            hue /= 60.0;
            int sector = (int)hue;
            double fraction = hue - sector;
            double p = value * (1.0 - saturation);
            double q = value * (1.0 - saturation * fraction);
            double t = value * (1.0 - saturation * (1.0 - fraction));
            // Example: hue 90, saturation 1, value 200 gives sector 1, fraction 0.5, p 0, q 100
            // and t 100, so red 100, green 200, blue 0.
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
        // The casts truncate, so 99.9 becomes 99.
        return Color.FromArgb((int)red, (int)green, (int)blue);
    }
}
