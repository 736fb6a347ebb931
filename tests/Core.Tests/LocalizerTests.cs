using System;
using System.IO;
using Xunit;

// Mono's registry is not safe for one key used from several threads at once, and most of these
// tests keep settings under HKCU\Software\HDD Observer: the test classes run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class LocalizerTests
{
    [Fact]
    public void ChosenLanguageFileGivesItsTextsAndTheCodeTheRest()
    {
        string folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages");
        Directory.CreateDirectory(folder);
        File.WriteAllLines(Path.Combine(folder, "Testish.lng"), new[] { "900001=Optionen {0}", "no text here", "900003=Zwei\\nZeilen" });
        try
        {
            Assert.Equal(new[] { "English", "Testish" }, LanguageService.GetLanguages());
            LanguageService.SetLanguage("Testish");
            LanguageService.Load();
            Assert.Equal("Optionen 2", Localizer.GetString(900001, "Options {0}", 2));
            Assert.Equal("Zwei\nZeilen", Localizer.GetString(900003, "Two lines"));
            Assert.Equal("Not translated", Localizer.GetString(900002, "Not translated"));
        }
        finally
        {
            LanguageService.SetLanguage(LanguageService.DefaultLanguage);
            LanguageService.Load();
            Directory.Delete(folder, true);
        }
        Assert.Equal("Options 2", Localizer.GetString(900001, "Options {0}", 2));
    }
}
