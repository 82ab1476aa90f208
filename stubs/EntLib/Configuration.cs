// Replacement for the Enterprise Library 1.x configuration types that AocFormatter uses:
// a provider base class initialised with its configuration view. Members called only.
namespace Microsoft.Practices.EnterpriseLibrary.Configuration
{
    public class ConfigurationView
    {
    }

    public abstract class ConfigurationProvider
    {
        public abstract void Initialize(ConfigurationView configurationView);
    }
}
