// Namespace named by the using directives of the automation catalogue; it holds no types.
namespace AgilityFramework.Persistence {
}
