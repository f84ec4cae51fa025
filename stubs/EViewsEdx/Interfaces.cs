// Stand-in for the host program's interop library EViewsEdx (the host can't be had here).
// It holds only the members that the parts declare or call.
using System.Runtime.InteropServices;

namespace EViewsEdx
{
    public enum OpenCreateMode { FileOpen = 1, FileCreate = 2, FileOpenOrCreate = 3 }
    public enum ReadWriteMode { FileReadOnly = 1, FileReadWrite = 2 }
    public enum WriteType { WriteProtect = 1, WriteOverwrite = 2, WriteMerge = 3 }
    public enum DbFormat { EViewsWorkfile = 1, EViewsDatabase = 2 }

    public enum MessageId
    {
        HideDbWin = 1, UserControlSize, AddSelected, ExportToWorkfile, PreviewSelected,
        CopySelected, DragSelected, DragSelectedAsLink, Exit
    }

    [ComVisible(true)]
    public interface IDatabaseManager
    {
        void Close();
        object GetAttributes(string clientInfo);
        IDatabase OpenDb(string databaseId, OpenCreateMode oc_mode, ReadWriteMode rw_mode, string server, string username, string password);
        bool ConfigurePreferences(string server, string username, string password, ref string prefs);
        void SetPreferences(string prefs);
        object GetDatabaseIds(string server, string username, string password);
        bool RenameDb(string srcDatabaseId, string destDatabaseId, string server, string username, string password);
        bool CopyDb(string srcDatabaseId, string destDatabaseId, string server, string username, string password, bool overwrite);
        bool DeleteDb(string databaseId, string server, string username, string password);
        bool ProposeName(ref string objectId, DbFormat destFormat, string destFreqInfo);
        void AdjustSearchNamePattern(ref string objectIdPattern);
    }

    [ComVisible(true)]
    public interface IDatabase
    {
        void Close();
        object GetAttributes();
        void SetAttributes(object attr);
        void ReadObject(string objectId, string destFreqInfo, ref object attr, ref object vals, ref object ids);
        void ReadObjectAttributes(string objectId, string destFreqInfo, ref object attr);
        void ReadObjects(object objectIds, object destFreqInfo, ref object attr, ref object vals, ref object ids);
        void SearchByAttributes(string searchExpression, string attrNames);
        bool SearchNext(ref string objectId, ref object attr);
        void SearchAbort();
        object SearchByBrowser(object browserArgs, ref string attrNames);
        void ListObjectAttributes(ref string attributeList, string delim, ref bool scanForCustom);
        void WriteObject(ref string objectId, object attr, object vals, object ids, WriteType overwriteMode);
        void WriteObjects(ref object errors, ref object objectIds, object attr, object vals, object ids, WriteType overwriteMode);
        void CopyObject(string srcObjectId, ref string destObjectId, bool overwrite = false);
        void DeleteObject(string objectId);
        void BeginWrite(string label);
        void EndWrite(int reserved);
        void RenameObject(string srcObjectId, string destObjectId);
        object GetCommandIds();
        object DoCommand(string commandId, object args);
    }

    [ComVisible(true)]
    public interface IDatabaseBrowser
    {
        object EViewsEvent(MessageId id, object commandArgs);
    }
}
