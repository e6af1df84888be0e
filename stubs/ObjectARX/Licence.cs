// Stand-in of the plug-in core's licence query: there is no licence here, so it always refuses.
internal partial class Module1
{
    internal static int GotLicense() => 0;
}
