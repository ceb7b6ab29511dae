/*
 * Empty shared parent for this module's settings controls, built on DotNetNuke's
 * ModuleSettingsBase.
 */
using DotNetNuke.Entities.Modules;

namespace galdeno.Modules.ContentPro
{
    public class ContentProModuleSettingsBase : ModuleSettingsBase
    {
    }
}
