/*
 * Declares an assembly-level attribute holding a name, order and enabled flag, a marker attribute
 * whose presence on an object's type can be tested, and interfaces for installable update
 * packages, status reporting and catalogs of downloadable items.
 */
using System;
using System.Runtime.InteropServices;
/// <summary>
/// Allowed only on assemblies and hidden from COM; its values are set once by the constructor and
/// are read-only afterwards.
/// </summary>
[AttributeUsage(AttributeTargets.Assembly), ComVisible(false)]
public sealed class ZalrozoDTUpdateable : Attribute
{
    private string name;
    private int order;
    private bool enabled;
    public ZalrozoDTUpdateable(string name, int order, bool enabled)
    {
        this.name = name;
        this.order = order;
        this.enabled = enabled;
    }
    public string Name
    {
        get
        {
            return this.name;
        }
    }
    public bool Enabled
    {
        get
        {
            return this.enabled;
        }
    }
    public int Order
    {
        get
        {
            return this.order;
        }
    }
}
public class ExemptAttribute : Attribute
{
    /// <summary>
    /// This is shared by every caller, and while it is true IsExempt returns false for any object.
    /// </summary>
    public static bool Disabled;
    public static bool IsExempt(object value)
    {
        if (ExemptAttribute.Disabled)
        {
            return false;
        }
        // The value argument must not be null. The check uses the runtime type and, by default,
        // also its base classes.
        Type type = value.GetType();
        return Attribute.GetCustomAttribute(type, typeof(ExemptAttribute)) != null;
    }
}
public interface IUpdatePackage
{
    string Name { get; }
    string Version { get; }
    void Install();
}
public interface IBrandedUpdatePackage : IUpdatePackage
{
    System.Drawing.Icon Icon { get; }
}
public interface IStatusReporter
{
    void Report(bool isError, params string[] messages);
}
public interface IDownloadItem
{
    string Title { get; }
    string Url { get; }
    bool IsActive { get; }
    void SetActive(bool value);
}
public interface IUpdateCatalog
{
    string Caption { get; }
    IDownloadItem[] Items { get; }
}
