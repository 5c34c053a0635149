/*
 * Holds the settings for one export: the target format, where the output goes (a Path or an
 * ExportStream), where the project comes from (a ProjectFile name or a ProjectFileStream), an
 * optional PrinterSettingsStream and export options. Each constructor sets exactly one output and
 * at most one project source, leaving the other members null. Every constructor sets ProjectType
 * to Unknown, BoxType to None and ExportOptions to a fresh ListLabelExportOptions built with null.
 */
using System.IO;

namespace evrilix.ListLabel23;

public sealed class ExportConfiguration
{
    /// <summary>
    /// No constructor sets this, so it starts false.
    /// </summary>
    public bool ShowResult { get; set; }

    public LlExportTarget ExportTarget { get; set; }

    public string? ProjectFile { get; set; }
    public string? Path { get; set; }
    public Stream? ProjectFileStream { get; set; }
    public Stream? PrinterSettingsStream { get; set; }
    public Stream? ExportStream { get; set; }

    public LlProject ProjectType { get; set; }

    public LlBoxType BoxType { get; set; }

    public ListLabelExportOptions ExportOptions { get; set; }

    public ExportConfiguration(LlExportTarget exportTarget, string path, string projectFile)
    {
        this.ExportTarget = exportTarget;
        this.Path = path;
        this.ProjectFile = projectFile;
        this.BoxType = LlBoxType.None;
        this.ProjectType = LlProject.Unknown;
        this.ExportOptions = new ListLabelExportOptions(null);
    }

    public ExportConfiguration(LlExportTarget exportTarget, string path, Stream projectFileStream)
        : this(exportTarget, path, projectFileStream, null)
    {
    }

    public ExportConfiguration(LlExportTarget exportTarget, string path, Stream? projectFileStream, Stream? printerSettingsStream)
    {
        this.ExportTarget = exportTarget;
        this.Path = path;
        this.ProjectFileStream = projectFileStream;
        this.PrinterSettingsStream = printerSettingsStream;
        this.ProjectType = LlProject.Unknown;
        this.BoxType = LlBoxType.None;
        this.ExportOptions = new ListLabelExportOptions(null);
    }

    public ExportConfiguration(LlExportTarget exportTarget, Stream exportStream, Stream projectFileStream)
        : this(exportTarget, exportStream, projectFileStream, null)
    {
    }

    /// <summary>
    /// Chains to the stream constructor with no project or printer stream, then sets ProjectFile,
    /// so the project comes from a file name while the output goes to exportStream.
    /// </summary>
    public ExportConfiguration(LlExportTarget exportTarget, Stream exportStream, string projectFile)
        : this(exportTarget, exportStream, null, null)
    {
        this.ProjectFile = projectFile;
        this.ProjectType = LlProject.Unknown;
    }

    public ExportConfiguration(LlExportTarget exportTarget, Stream exportStream, Stream? projectFileStream, Stream? printerSettingsStream)
    {
        this.ExportTarget = exportTarget;
        this.ExportStream = exportStream;
        this.ProjectFileStream = projectFileStream;
        this.PrinterSettingsStream = printerSettingsStream;
        this.ProjectType = LlProject.Unknown;
        this.BoxType = LlBoxType.None;
        this.ExportOptions = new ListLabelExportOptions(null);
    }
}
