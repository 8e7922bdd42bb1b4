// Stand-in for AutoCAD's Autodesk.AutoCAD.Runtime namespace: command registration attributes,
// the extension-application interface, runtime exceptions with their error status, SystemObjects.DynamicLinker.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public string GlobalName { get; }
    }

    public enum ErrorStatus
    {
        NullObjectId, InvalidInput, WasErased, NotOpenForWrite, KeyNotFound, DuplicateKey, NoActiveTransactions,
        InvalidIndex, NotApplicable, InvalidDxfCode, NoDatabase, NotInDatabase, InvalidObjectId
    }

    public class Exception : System.Exception
    {
        public Exception(ErrorStatus errorStatus) : this(errorStatus, errorStatus.ToString()) { }
        public Exception(ErrorStatus errorStatus, string message) : base(message) { }
    }

    public static class SystemObjects
    {
        public static DynamicLinker DynamicLinker { get; } = new DynamicLinker();
    }

    public class DynamicLinker
    {
        public int ProductLcid => Autodesk.AutoCAD.ApplicationServices.HostServices.ProductLcid;
    }
}
