/// <summary>
/// The native document info record that InputPdf.DocInfo points at. Nothing reads it.
/// </summary>
internal struct DocumentInfo
{
}
