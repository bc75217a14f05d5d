/*
 * Pairs an Entry's PC and logon time with a repeat Count.
 */
namespace LogViewerDll
{
    public class Entry_LogontimeComputerAndEntryTime : Entry
    {
        public int Count;

    }


}
