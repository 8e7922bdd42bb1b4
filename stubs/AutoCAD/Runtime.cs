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

    [Flags]
    public enum CommandFlags
    {
        Modal = 0, Transparent = 1, UsePickSet = 2, Redraw = 4, NoPaperSpace = 8, NoTileMode = 16,
        NoBlockEditor = 32, NoMultiple = 64, Session = 128, Interruptible = 256, NoHistory = 512, NoUndoMarker = 1024,
        DocExclusiveLock = 2048, DocReadLock = 4096
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) : this(null, globalName, null, CommandFlags.Modal) { }
        public CommandMethodAttribute(string globalName, CommandFlags flags) : this(null, globalName, null, flags) { }
        public CommandMethodAttribute(string groupName, string globalName, CommandFlags flags) : this(groupName, globalName, null, flags) { }
        public CommandMethodAttribute(string groupName, string globalName, string localizedNameId, CommandFlags flags)
        {
            GroupName = groupName; GlobalName = globalName; LocalizedNameId = localizedNameId; Flags = flags;
        }
        public string GroupName { get; }
        public string GlobalName { get; }
        public string LocalizedNameId { get; }
        public CommandFlags Flags { get; }
    }

    public enum ErrorStatus
    {
        OK = 0, NotImplementedYet, NullObjectId, InvalidInput, WasErased, NotOpenForWrite, KeyNotFound, DuplicateKey,
        NoActiveTransactions, InvalidIndex, NotApplicable, PointNotOnEntity, GeneralModelingFailure, InvalidDxfCode,
        UserBreak, WrongDatabase, WasOpenForWrite, OutOfRange, NoDatabase, InvalidKey, NotInDatabase, DegenerateGeometry,
        NonCoplanarGeometry, InvalidObjectId, UnknownHandle
    }

    public class Exception : System.Exception
    {
        public Exception(ErrorStatus errorStatus) : this(errorStatus, errorStatus.ToString()) { }
        public Exception(ErrorStatus errorStatus, string message) : base(message) { ErrorStatus = errorStatus; }
        public ErrorStatus ErrorStatus { get; }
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
