/// <summary>
/// Outside any namespace, so that ToolboxBitmapAttribute finds a resource by its full name.
/// </summary>
internal class ResourceFinder
{
}
