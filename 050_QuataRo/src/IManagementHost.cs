public enum ManagementButtonTypeEnum
{
    Splitter,       // Splitter desna stran
    Button,         // Button vsebuje tekst in sliko
    ButtonText,     // Button s samo tekstom
    ComboBox
}

public interface IManagementHost
{
    /// <summary>
    /// Omitting buttontype adds a Button, which carries both text and image.
    /// </summary>
    void AddButton(string key, string buttonText, ManagementButtonTypeEnum buttontype = ManagementButtonTypeEnum.Button);

    void RemoveButton(string key);

    // Izbere v meniju
    void SelectNode(string key);

    /// <summary>
    /// Returns a plain object that callers must cast to the type they expect.
    /// </summary>
    object GetOption(string key);

    void AddTreeSubitem(string key, string text, string parentKey = "");

}
