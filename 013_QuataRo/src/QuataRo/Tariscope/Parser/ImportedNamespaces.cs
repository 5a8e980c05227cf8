// Namespaces that files of this part import (using) but take no type from. Declaring them here
// lets those using directives compile; they hold nothing.
namespace QuataRo.Tariscope.DatabaseModel { }
namespace QuataRo.Tariscope.Parsers.Client { }
namespace QuataRo.Tariscope.Logic.Calls { }
namespace QuataRo.Shared.Types { }
namespace QuataRo.Shared.Logger.Core { }
