// Stand-in for the VSTO runtime interfaces and attributes (Microsoft.VisualStudio.Tools.Applications.Runtime,
// Microsoft.VisualStudio.Tools.Office): what a customization's generated code calls. The Word host
// (stubs/WordHost) implements the services and loads the customization with them.
using System;

namespace Microsoft.VisualStudio.Tools.Applications.Runtime
{
    /// <summary>The services the runtime hands to a customization (IHostItemProvider, ICachedDataProvider).</summary>
    public interface IRuntimeServiceProvider : IServiceProvider
    {
    }

    /// <summary>Hands out the host's objects (the Word application, the document) by type and cookie.</summary>
    public interface IHostItemProvider
    {
        bool GetHostObject(string primaryType, string primaryCookie, out object hostObject);
    }

    /// <summary>Keeps the fields marked [Cached] in the document.</summary>
    public interface ICachedDataProvider
    {
        bool IsCacheInitialized { get; }
        void FillCachedData(object hostItem);
        void StartCaching(object hostItem, string memberName);
        void StopCaching(object hostItem, string memberName);
        bool IsCached(object hostItem, string memberName);
        bool NeedsFill(object hostItem, string memberName);
    }

    /// <summary>The start sequence of a VSTO 2005 entry class, in the order the runtime calls it.</summary>
    public interface IStartup
    {
        void Initialize();
        void FinishInitialization();
        void InitializeDataBindings();
    }

    /// <summary>Marks the entry class of a customization.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class StartupObjectAttribute : Attribute
    {
        public StartupObjectAttribute(int index) { }
    }

    /// <summary>Marks a field whose value the runtime keeps in the document.</summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public sealed class CachedAttribute : Attribute
    {
    }
}
