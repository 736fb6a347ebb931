using System;
using System.Collections.Specialized;
using System.Net;

/// <summary>
/// Posts the usage statistics (product and version) to the statistics collector. The collector's
/// host stands for the program's server: its path is sent to the "ServerAddress" setting's address.
/// </summary>
public class StatsCollector
{
    private readonly string url;
    private readonly string product;
    private readonly string version;

    public StatsCollector(string url, string product, string version)
    {
        this.url = url;
        this.product = product;
        this.version = version;
    }

    public void Send()
    {
        NameValueCollection form = new NameValueCollection();
        form.Add("product", product);
        form.Add("version", version);
        using (WebClient client = new WebClient())
            client.UploadValues(AppInfo.ServerUrl(new Uri(url).PathAndQuery.TrimStart('/')), form);
    }
}
