/*
 * Writes pairs of small .docx files with Open XML, runs the built comparison program on them as a
 * child process and checks its report: whether texts, font sizes and boldness match, and the share
 * of those three checks that passed. Write fixes the styles so that formatting can come from a
 * run, a style or the defaults.
 */
using System;
using System.Diagnostics;
using System.IO;

using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using Xunit;

// Runs the comparison program on D:/file1.docx and D:/file2.docx, made by each test in a new
// working folder.
public class DocCompareTests
{
    /// <summary>
    /// Open XML sizes are in half points, so halfPoints 24 is 12 pt; Space Preserve keeps the
    /// trailing blank of "Hello " so that two runs join to "Hello world".
    /// </summary>
    static Run TextRun(string text, bool bold = false, int? halfPoints = null)
    {
        var properties = new RunProperties();
        if (bold) properties.Append(new Bold());
        if (halfPoints != null) properties.Append(new FontSize { Val = halfPoints.ToString() });
        return new Run(properties, new Text(text) { Space = SpaceProcessingModeValues.Preserve });
    }

    // A document whose first paragraph is made of the runs, with a Heading1 style (bold, 16 pt,
    // based on Normal) and 11 pt as the document's default size.
    static void Write(string path, string paragraphStyle, params Run[] runs)
    {
        using var document = WordprocessingDocument.Create(path, WordprocessingDocumentType.Document);
        var main = document.AddMainDocumentPart();
        main.AddNewPart<StyleDefinitionsPart>().Styles = new Styles(
            new DocDefaults(new RunPropertiesDefault(new RunPropertiesBaseStyle(new FontSize { Val = "22" }))),
            new Style { Type = StyleValues.Paragraph, StyleId = "Normal", Default = true },
            new Style(new BasedOn { Val = "Normal" }, new StyleRunProperties(new Bold(), new FontSize { Val = "32" }))
                { Type = StyleValues.Paragraph, StyleId = "Heading1" });
        var first = new Paragraph(runs);
        // Paragraph properties must come before the runs in a paragraph, hence PrependChild rather
        // than Append.
        if (paragraphStyle != null) first.PrependChild(new ParagraphProperties(new ParagraphStyleId { Val = paragraphStyle }));
        main.Document = new Document(new Body(first, new Paragraph(TextRun("Second paragraph"))));
    }

    static string Compare(Action<string> file1, Action<string> file2)
    {
        var folder = Directory.CreateTempSubdirectory().FullName;
        // Where "D:" is not a drive, the program's path D:/file1.docx is relative and resolves to
        // this subfolder.
        Directory.CreateDirectory(Path.Combine(folder, "D:"));
        file1(Path.Combine(folder, "D:", "file1.docx"));
        file2(Path.Combine(folder, "D:", "file2.docx"));
        // Standard input is redirected, so the program has no console to read keys from.
        var start = new ProcessStartInfo("dotnet", Path.Combine(AppContext.BaseDirectory, "prototype.dll"))
        {
            WorkingDirectory = folder, RedirectStandardOutput = true, RedirectStandardError = true, RedirectStandardInput = true,
        };
        using var program = Process.Start(start);
        // Standard output is read to its end before WaitForExit, so a full pipe cannot stall the
        // child while the test waits.
        var output = program.StandardOutput.ReadToEnd();
        program.WaitForExit();
        // With no console to read a key from, the closing Console.ReadKey throws.
        Assert.Contains("Cannot read keys", program.StandardError.ReadToEnd());
        // Dropping \r lets the expected strings use \n alone.
        return output.Replace("\r", "");
    }

    [Fact]
    public void EqualDocumentsMatchInEveryCheck()
    {
        var output = Compare(p => Write(p, null, TextRun("Hello world")), p => Write(p, null, TextRun("Hello world")));
        Assert.Equal("Compare file1 and file2:\n\nTexts match\nFont sizes match\nFont boldnesses match\n\n100.00% of correctness.\n", output);
    }

    [Fact]
    public void BoldAloneDiffering()
    {
        var output = Compare(p => Write(p, null, TextRun("Hello world", bold: true)), p => Write(p, null, TextRun("Hello world")));
        Assert.Contains("Texts match\nFont sizes match\nFont boldnesses don't match\n", output);
        // Two of the three checks match, which gives 66.67%.
        Assert.Contains("66.67% of correctness.", output);
    }

    [Fact]
    public void MixedFormattingInBothCountsAsMatch()
    {
        var output = Compare(p => Write(p, null, TextRun("Hello ", bold: true, halfPoints: 20), TextRun("world")),
                             p => Write(p, null, TextRun("Hello "), TextRun("world", bold: true, halfPoints: 28)));
        Assert.Contains("100.00% of correctness.", output);
    }

    [Fact]
    public void FormattingComesFromRunsStylesAndDefaults()
    {
        // Heading1 gives bold 16 pt, as the runs of file2 do themselves.
        var output = Compare(p => Write(p, "Heading1", TextRun("Title")), p => Write(p, null, TextRun("Title", bold: true, halfPoints: 32)));
        // Heading1's 32 half points and file2's own 32 both give 16 pt.
        Assert.Contains("100.00% of correctness.", output);

        // The document's default 11 pt differs from the run's own 12 pt, and the texts differ.
        output = Compare(p => Write(p, null, TextRun("One")), p => Write(p, null, TextRun("Two", halfPoints: 24)));
        Assert.Contains("Texts don't match\nFont sizes don't match\nFont boldnesses match\n", output);
        // Only boldness matches, one check of three: 33.33%.
        Assert.Contains("33.33% of correctness.", output);
    }
}
