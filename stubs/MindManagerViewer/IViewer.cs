// Stand-in for the interface of the host's embedded-browser add-in (another add-in, not part of
// this program): the members TelmeTro's MMEmbeddedBrowser calls. The host stand-in has no such
// add-in: GetAddInByProgramId answers null, and TelmeTro falls back as its code says.
namespace MindManagerViewer
{
    public delegate void BrowserUrlLoadedEventHandler();

    public interface IViewer
    {
        string BrowserURL { get; }
        event BrowserUrlLoadedEventHandler BrowserUrlLoaded;
        void OpenViewerPane();
        void EditDocument(string url);
    }
}
