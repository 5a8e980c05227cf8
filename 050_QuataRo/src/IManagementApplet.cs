using System.Windows.Forms;

/// <summary>
/// Plug-in panel driven by the host window. Init receives the host used to add buttons and tree
/// items. Key-based calls return bool results, and the host can ask CanProcess whether this applet
/// handles a key and IsSearchSupported before calling StartSearch.
/// </summary>
public interface IManagementApplet
{
    /// <summary>
    /// Vrne TRUE, ce se lahko zapri Management
    /// </summary>
    bool CanHide();

    /// <summary>
    /// TRUE ce applet podpira key
    /// </summary>
    bool CanProcess(string key);
    
    /// <summary>
    /// userControl ButtonClick
    /// </summary>
    bool ItemClick(string key);

    /// <summary>
    /// Sprozi se samo TopRight Hide
    /// </summary>
    bool Hide();

    /// <summary>
    /// Vhodni parametri
    /// </summary>
    void Init(IManagementHost host);

    /// <summary>
    /// userControl PopupMenu user control
    /// </summary>
    bool PopupMenu(string key);

    /// <summary>
    /// Prikaze control
    /// </summary>
    bool Show(string key);

    /// <summary>
    /// Toolbar aplet ButtonClick
    /// </summary>
    bool ToolbarPressed(string key);

    /// <summary>
    /// TRUE ce applet podpira iskanje.
    /// </summary>
    bool IsSearchSupported();

    /// <summary>
    /// Zacne iskanje.
    /// </summary>
    bool StartSearch(string searchText);

}
