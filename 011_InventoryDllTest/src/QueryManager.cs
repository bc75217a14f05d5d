/*
 * Runs searches over the computer inventories held by InventoryManager.Instance and keeps each
 * search's outcome as a QueryResult in an in-memory list. Add fills a QueryResult from its
 * arguments and picks one of five search routines by query type. Each routine walks every
 * inventory, asks QueryInventory for the chosen property's value on every device of the chosen
 * class, and groups the values it keeps into SingleQueryResult entries holding the value and the
 * names of the computers that report it. QueryInventory turns the two name strings into enum
 * values with Enum.Parse and calls a per-class reader for each device index; the reader switches
 * on the property enum and returns that value or an empty string. Results build up in call order
 * until ClearAll swaps in a fresh list.
 */
using System;
using System.Collections.Generic;
using System.Management;

namespace InventoryDllTest
{
    public class QueryManager
    {
        /// <summary>
        /// Grows by one QueryResult for each Add call whose type has a search routine, in call
        /// order. The constructor and ClearAll both assign a new list, so the routines can append
        /// to it without a null check.
        /// </summary>
        private List<QueryResult> _listQueryResults;
        /// <summary>
        /// Hands out the live list, not a copy, so callers see later searches appear in it and can
        /// change it themselves. After ClearAll this property returns the new list, while a
        /// reference fetched earlier still holds the old results and gets no further entries.
        /// </summary>
        public List<QueryResult> QueryResultsList
        {
            get { return _listQueryResults; }
        }

        /// <summary>
        /// Starts with an empty result list so the first Add can append at once.
        /// </summary>
        public QueryManager()
        {
            _listQueryResults = new List<QueryResult>();
        }

        /// <summary>
        /// Replaces the list with a new empty one rather than emptying the existing list. Code
        /// holding the old list from QueryResultsList keeps its results unchanged and does not see
        /// searches made after this call.
        /// </summary>
        public void ClearAll()
        {
            _listQueryResults = null;
            _listQueryResults = new List<QueryResult>();
        }

        #region Query Type Specific

        /// <summary>
        /// Builds one search from four strings and runs it at once against the inventories loaded
        /// at that moment. strInfoType must name an EInventoryItem_WMIClass member and
        /// strSingleInfo a member of that class's property enum, for example "BASEBOARD" and
        /// "MANUFACTURER". Neither is parsed here: QueryInventory parses them per computer, so with
        /// no computers loaded a bad or null name goes unnoticed, and otherwise the Enum.Parse
        /// exception escapes from this method before anything is appended. strInputString is what
        /// the value is compared with; the find-all search does not read it.
        /// </summary>
        public void Add(EQueryType type, string strInfoType, string strSingleInfo, string strInputString)
        {
            // The QueryResult is filled before dispatch because every search routine reads Info,
            // MemberToSearch and InputString from it and appends it to the result list when it
            // finishes.
            QueryResult queryResult = new QueryResult();
            queryResult.Info = strInfoType;
            queryResult.MemberToSearch = strSingleInfo;
            // No input text searches as the empty text.
            queryResult.InputString = strInputString ?? "";
            // QueryType is stored with the result for later readers; the switch below dispatches
            // on the parameter, not on this field.
            queryResult.QueryType = type;

            // There is no default branch. A type with no case here leaves the prepared QueryResult
            // unused: nothing is appended and no exception is raised, so the caller cannot tell
            // such a call from one that was never made.
            switch (type)
            {
                case EQueryType.QueryType_MATCHEXACT:
                    _AddMatchExactQuery(queryResult);
                    break;
                case EQueryType.QueryType_MATCHSEQ:
                    _AddMatchSequenceQuery(queryResult);
                    break;
                case EQueryType.QueryType_AVOIDEXACT:
                    _AddAvoidExactQuery(queryResult);
                    break;
                case EQueryType.QueryType_AVOIDSEQ:
                    _AddAvoidSequenceQuery(queryResult);
                    break;
                case EQueryType.QueryType_FINDALL:
                    _AddFindAllQuery(queryResult);
                    break;
            }
        }

        #region FindAll

        /// <summary>
        /// Lists every distinct value the chosen property takes across all computers, with no
        /// filtering by InputString. Values are grouped by exact, case-sensitive string equality,
        /// so "Intel" and "INTEL" become two entries. Worked example: computer A has two devices
        /// that both report "X", and computer B has devices reporting "X" and "Y". A's first "X"
        /// creates entry X [A]. A's second "X" finds that entry and sees A is already listed. B's
        /// "X" extends it to X [A, B], and B's "Y" creates Y [B].
        /// </summary>
        private void _AddFindAllQuery(QueryResult queryResult)
        {
            // Computers are visited in InvList order. That order fixes the order of names inside
            // each entry and the order of entries whose values first appear on different
            // computers. A computer with no devices of the class gives an empty list and so
            // appears in no entry.
            foreach (Inventory inv in InventoryManager.Instance.InvList)
            {
                // One string per device of the class on this computer, in device order. This
                // search never lower-cases the values, so a null value is grouped like any other;
                // the == test below treats two nulls as equal.
                List<string> returnStrings = QueryInventory(inv, queryResult.Info, queryResult.MemberToSearch);

                foreach (string str in returnStrings)
                {
                    // Starts true because, for the very first value, SingleResults is still empty
                    // and the inner loop never runs. The value must then fall through to the
                    // creation branch below.
                    bool bAddNewQueryString = true;
                    foreach (SingleQueryResult singleResult in queryResult.SingleResults)
                    {
                        // Set back to true on each pass. It stays false only when the matching
                        // entry was found, because the loop breaks right after setting it to
                        // false.
                        bAddNewQueryString = true;

                        // Ordinal string equality on the original value decides the group; no case
                        // folding happens in this search.
                        if (singleResult.ReturnedString == str)
                        {
                            bool bIsNew = true;
                            // Linear scan of the names already under this value. A computer with
                            // several devices reporting the same string is listed only once under
                            // it. The scan goes on after a hit, which only costs time.
                            foreach (string pcName in singleResult.PCNames)
                            {
                                if (pcName == inv.PCName)
                                {
                                    bIsNew = false;
                                }
                            }

                            if (bIsNew)
                            {
                                singleResult.PCNames.Add(inv.PCName);
                            }

                            // The value is handled, so scanning stops. Values are unique across
                            // entries, as the creation branch below shows, so no second entry
                            // could match anyway.
                            bAddNewQueryString = false;
                            break;
                        }
                    }

                    // Reached with true only when no entry holds this exact string. That keeps
                    // ReturnedString unique within SingleResults for this search.
                    if (bAddNewQueryString)
                    {
                        SingleQueryResult singleResult = new SingleQueryResult();
                        singleResult.PCNames.Add(inv.PCName);
                        singleResult.ReturnedString = str;
                        queryResult.SingleResults.Add(singleResult);
                    }
                }
            }

            // Appended even when SingleResults is empty, for example when no computer has a device
            // of the class. Each find-all call therefore adds exactly one item to the result list.
            _listQueryResults.Add(queryResult);
        }

        #endregion FindAll


        #region Match Exact

        /// <summary>
        /// Exact match compares each value a computer reports for the property and stops at that
        /// computer's first hit, so each computer is listed once. Every matching computer goes
        /// into one shared entry.
        /// </summary>
        private void _AddMatchExactQuery(QueryResult queryResult)
        {
            SingleQueryResult singleResult = null;
            // Computers are visited in InvList order, so the names in the single entry follow that
            // order. A computer with no devices of the class returns no values and can never
            // match, however the input is set.
            foreach (Inventory inv in InventoryManager.Instance.InvList)
            {
                List<string> returnStrings = QueryInventory(inv, queryResult.Info, queryResult.MemberToSearch);

                // Worked example with input "intel": computer A reports "AMD" and then "Intel".
                // The first value fails, the second matches, A is added, and any further devices
                // of A are skipped by the break below.
                foreach (string strResult in returnStrings)
                {
                    string strInput = queryResult.InputString;

                    // ToLower uses the current culture, so case folding can differ between
                    // machines with different culture settings. A null value throws
                    // NullReferenceException here.
                    string resultLower = strResult.ToLower();
                    // Both sides are lowered before ==, so the comparison ignores case: input
                    // "INTEL" matches a stored "Intel". InputString is never null here because Add
                    // replaces a null input with an empty string before dispatch.
                    string inputLower = strInput.ToLower();

                    if (resultLower == inputLower)
                    {
                        // There is at most one entry, and it is created on the first hit. If no
                        // computer matches, no entry is added to SingleResults, but the QueryResult
                        // is still appended with an empty SingleResults.
                        if (singleResult == null)
                        {
                            singleResult = new SingleQueryResult();
                        }

                        singleResult.PCNames.Add(inv.PCName);
                        // This is overwritten by each matching computer, so the entry keeps the
                        // original spelling of the last match. With A reporting "Intel", B
                        // reporting "INTEL" and input "intel", the entry lists [A, B] with
                        // ReturnedString "INTEL".
                        singleResult.ReturnedString = strResult;
                        break;
                    }
                }
            }

            if (singleResult != null)
            {
                queryResult.SingleResults.Add(singleResult);
            }
            _listQueryResults.Add(queryResult);
        }

        #endregion


        #region Match Sequence

        /// <summary>
        /// Keeps every value that contains InputString anywhere, ignoring case. It groups the kept
        /// values by their exact original spelling, with the names of the computers reporting each.
        /// Worked example with input "core": "Intel Core" on A, "Intel Core" on B and "INTEL CORE"
        /// on C all contain it once lowered. The grouping compares original strings, however, so
        /// the result has two entries: "Intel Core" [A, B] and "INTEL CORE" [C].
        /// </summary>
        private void _AddMatchSequenceQuery(QueryResult queryResult)
        {
            // Declared once for the whole search but set to true before each grouping pass, so its
            // value never carries over from one kept value to the next.
            bool bAddNew = true;

            foreach (Inventory inv in InventoryManager.Instance.InvList)
            {
                // Unlike exact match, there is no early exit per computer. Every value of every
                // device is tested, so one computer can appear under several entries if its
                // devices report different matching strings.
                List<string> returnStrings = QueryInventory(inv, queryResult.Info, queryResult.MemberToSearch);

                foreach (string response in returnStrings)
                {
                    // Both strings are lowered with the current culture. Contains on the lowered
                    // strings is then an ordinal substring test, so no further case or culture
                    // rules apply at that step.
                    string inputLower = queryResult.InputString.ToLower();
                    string responseLower = response.ToLower();

                    // An empty InputString is contained in every string, so a sequence match with
                    // "" lists every value, and an avoid-sequence search with ""
                    // (_AddAvoidSequenceQuery) lists none.
                    bool bContainsStr = responseLower.Contains(inputLower);

                    if (bContainsStr)
                    {
                        bAddNew = true;
                        foreach (SingleQueryResult singleResult in queryResult.SingleResults)
                        {
                            // Groups by ordinal equality on the original, unlowered value; see the
                            // worked example above for how spellings that differ only in case
                            // split apart.
                            if (singleResult.ReturnedString == response)
                            {
                                bool bIsNew = true;
                                foreach (string pcName in singleResult.PCNames)
                                {
                                    if (pcName == inv.PCName)
                                    {
                                        bIsNew = false;
                                    }
                                }

                                // The computer is added only if it is not yet listed under this
                                // value, so two devices on one computer that report the same
                                // string name that computer once.
                                if (bIsNew)
                                {
                                    singleResult.PCNames.Add(inv.PCName);
                                }

                                // Stops the scan as soon as the value's entry is found. Each
                                // string has at most one entry, because new entries are made only
                                // when none matched.
                                bAddNew = false;
                                break;
                            }
                        }

                        // True when no entry holds this exact string yet. The new entry starts
                        // with this computer as its only name and is placed after all existing
                        // entries.
                        if (bAddNew)
                        {
                            SingleQueryResult singleResult = new SingleQueryResult();
                            singleResult.PCNames.Add(inv.PCName);
                            singleResult.ReturnedString = response;
                            queryResult.SingleResults.Add(singleResult);
                        }
                    }
                }
            }

            // Appended even when no value contained the input and SingleResults is empty, so each
            // call adds one item to the result list.
            _listQueryResults.Add(queryResult);
        }

        #endregion

        #region Avoid Exact

        /// <summary>
        /// Keeps every value whose lowered form differs from the lowered input and groups the kept
        /// values by exact original string with their computers. Matching ignores case, but
        /// grouping does not: with input "intel", "AMD" on A and "amd" on B give two entries, "AMD"
        /// [A] and "amd" [B], while "INTEL" on C is dropped. A computer with no devices of the
        /// class reports no values, so it never appears here even though it has no matching value.
        /// </summary>
        private void _AddAvoidExactQuery(QueryResult queryResult)
        {
            // Set to true before each grouping pass below; its starting value here is not relied
            // on.
            bool bAddNew = true;

            foreach (Inventory inv in InventoryManager.Instance.InvList)
            {
                // One string per device, so a computer with three devices of the class is tested
                // three times and can add its name under up to three different entries.
                List<string> returnStrings = QueryInventory(inv, queryResult.Info, queryResult.MemberToSearch);
                foreach (string response in returnStrings)
                {
                    string inputLower = queryResult.InputString.ToLower();
                    string responseLower = response.ToLower();

                    // This is true for any value that differs from the input, so a computer that
                    // reports one matching and one differing value still appears, under the
                    // differing value. As in sequence match, every value of every computer is
                    // examined here.
                    if (responseLower != inputLower)
                    {
                        bAddNew = true;
                        foreach (SingleQueryResult singleResult in queryResult.SingleResults)
                        {
                            // From here on the grouping works as in the sequence search: ordinal
                            // equality on the original value picks the entry, and the name scan
                            // below stops a computer from being listed twice under one value.
                            if (singleResult.ReturnedString == response)
                            {
                                bool bIsNew = true;
                                foreach (string pcName in singleResult.PCNames)
                                {
                                    if (pcName == inv.PCName)
                                    {
                                        bIsNew = false;
                                    }
                                }

                                if (bIsNew)
                                {
                                    singleResult.PCNames.Add(inv.PCName);
                                }

                                bAddNew = false;
                                break;
                            }
                        }

                        // A value not yet present gets its own entry, added at the end of
                        // SingleResults with this computer as its first name.
                        if (bAddNew)
                        {
                            SingleQueryResult singleResult = new SingleQueryResult();
                            singleResult.PCNames.Add(inv.PCName);
                            singleResult.ReturnedString = response;
                            queryResult.SingleResults.Add(singleResult);
                        }
                    }
                }
            }

            // Appended even when every value equalled the input and nothing was kept.
            _listQueryResults.Add(queryResult);
        }
        #endregion

        #region Avoid Sequence
        /// <summary>
        /// Keeps every value whose lowered form does not contain the lowered input, grouped by
        /// exact original string. Worked example with input "usb": computer A reports "USB Root
        /// Hub" and "PCI Bus". The lowered "usb root hub" contains "usb" and is dropped; "PCI Bus"
        /// does not, so the result is one entry, "PCI Bus" [A]. As in the other filters, computers
        /// without devices of the class never appear.
        /// </summary>
        private void _AddAvoidSequenceQuery(QueryResult queryResult)
        {
            // Set to true before each grouping pass, as in the other searches, so its first value
            // is not used.
            bool bAddNew = true;

            foreach (Inventory inv in InventoryManager.Instance.InvList)
            {
                // Each device of each computer is tested; the loop keeps going after a kept value,
                // so one computer can sit under several entries.
                List<string> returnStrings = QueryInventory(inv, queryResult.Info, queryResult.MemberToSearch);

                foreach (string response in returnStrings)
                {
                    string inputLower = queryResult.InputString.ToLower();
                    string responseLower = response.ToLower();

                    bool bContainsStr = responseLower.Contains(inputLower);

                    // The mirror of sequence match: every value of each
                    // computer that lacks the input text is grouped by its exact string.
                    if (!bContainsStr)
                    {
                        bAddNew = true;
                        foreach (SingleQueryResult singleResult in queryResult.SingleResults)
                        {
                            // Ordinal equality on the original string again decides the group. Two
                            // values that differ only in case are both kept here and end up in
                            // separate entries.
                            if (singleResult.ReturnedString == response)
                            {
                                bool bIsNew = true;
                                foreach (string pcName in singleResult.PCNames)
                                {
                                    if (pcName == inv.PCName)
                                    {
                                        bIsNew = false;
                                    }
                                }

                                // Only a computer not already named under this value is added, so
                                // repeated devices reporting one string give one name.
                                if (bIsNew)
                                {
                                    singleResult.PCNames.Add(inv.PCName);
                                }

                                bAddNew = false;
                                break;
                            }
                        }

                        // No entry had this exact string, so a new one is started with this
                        // computer's name.
                        if (bAddNew)
                        {
                            SingleQueryResult singleResult = new SingleQueryResult();
                            singleResult.PCNames.Add(inv.PCName);
                            singleResult.ReturnedString = response;
                            queryResult.SingleResults.Add(singleResult);
                        }
                    }
                }
            }

            // Appended whether or not anything was kept, so this search also adds exactly one
            // QueryResult per call.
            _listQueryResults.Add(queryResult);
        }




        #endregion

        #endregion

        #region General Query LOGIC

        /// <summary>
        /// Collects, for one computer, one property from every device of one class: one string per
        /// device, in the order the inventory lists them. strInfoType is parsed once per call.
        /// strSingleInfo is parsed inside the device loop, so a computer with no devices of the
        /// class never parses it. A bad property name therefore throws only when some computer has
        /// such a device. This Enum.Parse overload is case-sensitive and throws ArgumentException
        /// for an unknown name and ArgumentNullException for null.
        /// </summary>
        private List<string> QueryInventory(Inventory inv, string strInfoType, string strSingleInfo)
        {
            // A new list is made on every call, so the search routines can iterate it without it
            // being touched by later calls. It stays empty when the computer has no devices of the
            // class.
            List<string> returnStrings = new List<string>();

            // This Enum.Parse overload also accepts a numeric string. A number with no case below
            // reaches the default branch and yields an empty list instead of an exception.
            EInventoryItem_WMIClass eInfoType = (EInventoryItem_WMIClass)Enum.Parse(typeof(EInventoryItem_WMIClass), strInfoType);

            // Each case follows one pattern: loop over the device list for the class, parse that
            // class's property enum, and call the class's reader with the current index. The loop
            // keeps the index below Count, which is the reader's precondition. Example: a computer
            // with two BASEBOARD entries and "MANUFACTURER" gives a two-string list with each
            // board's Manufacturer, in list order.
            switch (eInfoType)
            {
                case EInventoryItem_WMIClass.BASEBOARD:
                    for (int iBaseboardIndex = 0; iBaseboardIndex < inv.BaseBoard.Count; ++iBaseboardIndex)
                    {
                        // Parsed inside the loop and so once per device; the result is the same on
                        // every pass, and with zero devices the parse never happens.
                        EInventoryItem_BASEBOARD eSingleInfoType = (EInventoryItem_BASEBOARD)Enum.Parse(typeof(EInventoryItem_BASEBOARD), strSingleInfo);
                        returnStrings.Add(QueryBaseBoardInfo(inv, eSingleInfoType, iBaseboardIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.BATTERY:
                    for (int iIndex = 0; iIndex < inv.Battery.Count; ++iIndex)
                    {
                        EInventoryItem_BATTERY eSingleInfoType = (EInventoryItem_BATTERY)Enum.Parse(typeof(EInventoryItem_BATTERY), strSingleInfo);
                        returnStrings.Add(QueryBatteryInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.BIOS:
                    for (int iIndex = 0; iIndex < inv.BIOS.Count; ++iIndex)
                    {
                        EInventoryItem_BIOS eSingleInfoType = (EInventoryItem_BIOS)Enum.Parse(typeof(EInventoryItem_BIOS), strSingleInfo);
                        returnStrings.Add(QueryBIOSInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.CDROM:
                    for (int iIndex = 0; iIndex < inv.CDROM.Count; ++iIndex)
                    {
                        EInventoryItem_CDROM eSingleInfoType = (EInventoryItem_CDROM)Enum.Parse(typeof(EInventoryItem_CDROM), strSingleInfo);
                        returnStrings.Add(QueryCDROMInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.COMPUTERSYSTEM:
                    for (int iIndex = 0; iIndex < inv.ComputerSystem.Count; ++iIndex)
                    {
                        EInventoryItem_COMPUTERSYSTEM eSingleInfoType = (EInventoryItem_COMPUTERSYSTEM)Enum.Parse(typeof(EInventoryItem_COMPUTERSYSTEM), strSingleInfo);
                        returnStrings.Add(QueryComputerSystemInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.DISKDRIVE:
                    for (int iIndex = 0; iIndex < inv.DiskDrive.Count; ++iIndex)
                    {
                        EInventoryItem_DISKDRIVE eSingleInfoType = (EInventoryItem_DISKDRIVE)Enum.Parse(typeof(EInventoryItem_DISKDRIVE), strSingleInfo);
                        returnStrings.Add(QueryDiskDriveInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.DISPLAY:
                    for (int iIndex = 0; iIndex < inv.Display.Count; ++iIndex)
                    {
                        EInventoryItem_DISPLAY eSingleInfoType = (EInventoryItem_DISPLAY)Enum.Parse(typeof(EInventoryItem_DISPLAY), strSingleInfo);
                        returnStrings.Add(QueryDisplayInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.FAN:
                    for (int iIndex = 0; iIndex < inv.Fan.Count; ++iIndex)
                    {
                        EInventoryItem_FAN eSingleInfoType = (EInventoryItem_FAN)Enum.Parse(typeof(EInventoryItem_FAN), strSingleInfo);
                        returnStrings.Add(QueryFanInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.HEATPIPE:
                    for (int iIndex = 0; iIndex < inv.HeatPipe.Count; ++iIndex)
                    {
                        EInventoryItem_HEATPIPE eSingleInfoType = (EInventoryItem_HEATPIPE)Enum.Parse(typeof(EInventoryItem_HEATPIPE), strSingleInfo);
                        returnStrings.Add(QueryHeatpipeInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.IDECONTROLLER:
                    for (int iIndex = 0; iIndex < inv.IdeController.Count; ++iIndex)
                    {
                        EInventoryItem_IDECONTROLLER eSingleInfoType = (EInventoryItem_IDECONTROLLER)Enum.Parse(typeof(EInventoryItem_IDECONTROLLER), strSingleInfo);
                        returnStrings.Add(QueryIDEInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.IEEE1394CONTROLLER:
                    // The IEEE1394CONTROLLER class reads its devices from the One_Three_Nine_Four
                    // list of the inventory.
                    for (int iIndex = 0; iIndex < inv.One_Three_Nine_Four.Count; ++iIndex)
                    {
                        EInventoryItem_IEEE1394CONTROLLER eSingleInfoType = (EInventoryItem_IEEE1394CONTROLLER)Enum.Parse(typeof(EInventoryItem_IEEE1394CONTROLLER), strSingleInfo);
                        returnStrings.Add(QueryIEEE1394Info(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.IRDEVICE:
                    for (int iIndex = 0; iIndex < inv.IrDevice.Count; ++iIndex)
                    {
                        EInventoryItem_IRDEVICE eSingleInfoType = (EInventoryItem_IRDEVICE)Enum.Parse(typeof(EInventoryItem_IRDEVICE), strSingleInfo);
                        returnStrings.Add(QueryIRInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.KEYBOARD:
                    for (int iIndex = 0; iIndex < inv.Keyboard.Count; ++iIndex)
                    {
                        EInventoryItem_KEYBOARD eSingleInfoType = (EInventoryItem_KEYBOARD)Enum.Parse(typeof(EInventoryItem_KEYBOARD), strSingleInfo);
                        returnStrings.Add(QueryKeyboardInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.MEMORY:
                    // The MEMORY class reads from the MemoryBank list, so the number of strings
                    // equals the number of entries in that list.
                    for (int iIndex = 0; iIndex < inv.MemoryBank.Count; ++iIndex)
                    {
                        EInventoryItem_MEMORY eSingleInfoType = (EInventoryItem_MEMORY)Enum.Parse(typeof(EInventoryItem_MEMORY), strSingleInfo);
                        returnStrings.Add(QueryMemoryInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.NETWORKADAPTER:
                    for (int iIndex = 0; iIndex < inv.NetworkAdapter.Count; ++iIndex)
                    {
                        EInventoryItem_NETWORKADAPTER eSingleInfoType = (EInventoryItem_NETWORKADAPTER)Enum.Parse(typeof(EInventoryItem_NETWORKADAPTER), strSingleInfo);
                        returnStrings.Add(QueryNetworkAdapterInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.OS:
                    // The OS class reads from the OperatingSystem list; a computer with more than
                    // one entry there reports one value per entry.
                    for (int iIndex = 0; iIndex < inv.OperatingSystem.Count; ++iIndex)
                    {
                        EInventoryItem_OS eSingleInfoType = (EInventoryItem_OS)Enum.Parse(typeof(EInventoryItem_OS), strSingleInfo);
                        returnStrings.Add(QueryOSInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.PARALLELPORT:
                    for (int iIndex = 0; iIndex < inv.ParallelPort.Count; ++iIndex)
                    {
                        EInventoryItem_PARALLELPORT eSingleInfoType = (EInventoryItem_PARALLELPORT)Enum.Parse(typeof(EInventoryItem_PARALLELPORT), strSingleInfo);
                        returnStrings.Add(QueryParallelPortInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.PCMCIA:
                    // The PCMCIA class reads from the PcmciaController list.
                    for (int iIndex = 0; iIndex < inv.PcmciaController.Count; ++iIndex)
                    {
                        EInventoryItem_PCMCIA eSingleInfoType = (EInventoryItem_PCMCIA)Enum.Parse(typeof(EInventoryItem_PCMCIA), strSingleInfo);
                        returnStrings.Add(QueryPCMCIAInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.POINTINGDEVICE:
                    for (int iIndex = 0; iIndex < inv.PointingDevice.Count; ++iIndex)
                    {
                        EInventoryItem_POINTINGDEVICE eSingleInfoType = (EInventoryItem_POINTINGDEVICE)Enum.Parse(typeof(EInventoryItem_POINTINGDEVICE), strSingleInfo);
                        returnStrings.Add(QueryPointingDeviceInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.PORTABLEBATTERY:
                    for (int iIndex = 0; iIndex < inv.PortableBattery.Count; ++iIndex)
                    {
                        EInventoryItem_PORTABLEBATTERY eSingleInfoType = (EInventoryItem_PORTABLEBATTERY)Enum.Parse(typeof(EInventoryItem_PORTABLEBATTERY), strSingleInfo);
                        returnStrings.Add(QueryPortableBatteryInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.PORTCONNECTOR:
                    for (int iIndex = 0; iIndex < inv.PortConnector.Count; ++iIndex)
                    {
                        EInventoryItem_PORTCONNECTOR eSingleInfoType = (EInventoryItem_PORTCONNECTOR)Enum.Parse(typeof(EInventoryItem_PORTCONNECTOR), strSingleInfo);
                        returnStrings.Add(QueryPortConnectorInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.POTSMODEM:
                    for (int iIndex = 0; iIndex < inv.POTSModem.Count; ++iIndex)
                    {
                        EInventoryItem_POTSMODEM eSingleInfoType = (EInventoryItem_POTSMODEM)Enum.Parse(typeof(EInventoryItem_POTSMODEM), strSingleInfo);
                        returnStrings.Add(QueryPOTSInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.PRINTER:
                    for (int iIndex = 0; iIndex < inv.Printer.Count; ++iIndex)
                    {
                        EInventoryItem_PRINTER eSingleInfoType = (EInventoryItem_PRINTER)Enum.Parse(typeof(EInventoryItem_PRINTER), strSingleInfo);
                        returnStrings.Add(QueryPrinterInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.PROCESSOR:
                    for (int iIndex = 0; iIndex < inv.Processor.Count; ++iIndex)
                    {
                        EInventoryItem_PROCESSOR eSingleInfoType = (EInventoryItem_PROCESSOR)Enum.Parse(typeof(EInventoryItem_PROCESSOR), strSingleInfo);
                        returnStrings.Add(QueryProcessorInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.PRODUCT:
                    for (int iIndex = 0; iIndex < inv.Product.Count; ++iIndex)
                    {
                        EInventoryItem_PRODUCT eSingleInfoType = (EInventoryItem_PRODUCT)Enum.Parse(typeof(EInventoryItem_PRODUCT), strSingleInfo);
                        returnStrings.Add(QueryProductInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.REFRIGERATION:
                    for (int iIndex = 0; iIndex < inv.Refrigeration.Count; ++iIndex)
                    {
                        EInventoryItem_REFRIGERATION eSingleInfoType = (EInventoryItem_REFRIGERATION)Enum.Parse(typeof(EInventoryItem_REFRIGERATION), strSingleInfo);
                        returnStrings.Add(QueryRefrigerationInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.SCSICONTROLLER:
                    for (int iIndex = 0; iIndex < inv.ScsiController.Count; ++iIndex)
                    {
                        EInventoryItem_SCSICONTROLLER eSingleInfoType = (EInventoryItem_SCSICONTROLLER)Enum.Parse(typeof(EInventoryItem_SCSICONTROLLER), strSingleInfo);
                        returnStrings.Add(QuerySCSIInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.SERIALPORT:
                    for (int iIndex = 0; iIndex < inv.SerialPort.Count; ++iIndex)
                    {
                        EInventoryItem_SERIALPORT eSingleInfoType = (EInventoryItem_SERIALPORT)Enum.Parse(typeof(EInventoryItem_SERIALPORT), strSingleInfo);
                        returnStrings.Add(QuerySerialPortInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.SOUND:
                    for (int iIndex = 0; iIndex < inv.Sound.Count; ++iIndex)
                    {
                        EInventoryItem_SOUND eSingleInfoType = (EInventoryItem_SOUND)Enum.Parse(typeof(EInventoryItem_SOUND), strSingleInfo);
                        returnStrings.Add(QuerySoundInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.SYSTEMENCLOSURE:
                    for (int iIndex = 0; iIndex < inv.SystemEnclosure.Count; ++iIndex)
                    {
                        EInventoryItem_SYSTEMENCLOSURE eSingleInfoType = (EInventoryItem_SYSTEMENCLOSURE)Enum.Parse(typeof(EInventoryItem_SYSTEMENCLOSURE), strSingleInfo);
                        returnStrings.Add(QuerySystemEnclosureInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.USBCONTROLLER:
                    for (int iIndex = 0; iIndex < inv.UsbController.Count; ++iIndex)
                    {
                        EInventoryItem_USBCONTROLLER eSingleInfoType = (EInventoryItem_USBCONTROLLER)Enum.Parse(typeof(EInventoryItem_USBCONTROLLER), strSingleInfo);
                        returnStrings.Add(QueryUSBInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                case EInventoryItem_WMIClass.VIDEOADAPTER:
                    for (int iIndex = 0; iIndex < inv.VideoAdapter.Count; ++iIndex)
                    {
                        EInventoryItem_VIDEOADAPTER eSingleInfoType = (EInventoryItem_VIDEOADAPTER)Enum.Parse(typeof(EInventoryItem_VIDEOADAPTER), strSingleInfo);
                        returnStrings.Add(QueryVideoAdapterInfo(inv, eSingleInfoType, iIndex));
                    }
                    break;
                // A parsed class with no case here returns the empty list. No computer then
                // contributes values, and every search stores a QueryResult with no entries.
                default:
                    break;

            }
            // The caller owns the returned list. Its length is the device count for the class, or
            // zero, and it may contain null or empty strings taken unchanged from the readers.
            return returnStrings;
        }

        #endregion

        #region Specific Query LOGIC

        /// <summary>
        /// Returns one property of the baseboard at iIndex. The element is read before the switch,
        /// so the index must be below inv.BaseBoard.Count; QueryInventory's loop ensures this.
        /// Listed cases return the stored value unchanged, null included. A property value with no
        /// case here gives the empty string, which an exact search with empty input treats as a
        /// match.
        /// </summary>
        private string QueryBaseBoardInfo(Inventory inv, EInventoryItem_BASEBOARD i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_BaseBoard baseBoard = inv.BaseBoard[iIndex];
            switch (i)
            {
                case EInventoryItem_BASEBOARD.HOSTINGBOARD:
                    // HOSTINGBOARD reads the IsMotherboard property; the enum name and property
                    // name differ here.
                    return(baseBoard.IsMotherboard);
                case EInventoryItem_BASEBOARD.MANUFACTURER:
                    return(baseBoard.Manufacturer);
                case EInventoryItem_BASEBOARD.MODEL:
                    return(baseBoard.Model);
                case EInventoryItem_BASEBOARD.NAME:
                    return(baseBoard.Name);
                case EInventoryItem_BASEBOARD.PRODUCT:
                    return(baseBoard.Product);
                case EInventoryItem_BASEBOARD.REQUIRESDAUGHTERBOARD:
                    // Values are compared as text by every search, so a flag like this matches
                    // only the exact spelling stored by the inventory, ignoring case in the
                    // filtering searches.
                    return(baseBoard.RequiresDaughterboard);
                case EInventoryItem_BASEBOARD.SERIALNUMBER:
                    return(baseBoard.SerialNumber);
                case EInventoryItem_BASEBOARD.STATUS:
                    return(baseBoard.Status);
                case EInventoryItem_BASEBOARD.VERSION:
                    return(baseBoard.Version);
                default:
                    break;
            }

            // Reached only for a property value with no case above; the empty string then takes
            // part in the search like any device value.
            return returnString;
        }

        /// <summary>
        /// Returns one property of the battery at iIndex in inv.Battery. The index comes from
        /// QueryInventory's loop and stays below Count. Several enum names map to differently named
        /// properties: RECHARGETIME reads BatteryRechargeTime and STATUS reads BatteryStatus.
        /// EXPECTEDBATTERYLIFE and EXPECTEDLIFE read two separate properties, ExpectedBatteryLife
        /// and ExpectedLife.
        /// </summary>
        private string QueryBatteryInfo(Inventory inv, EInventoryItem_BATTERY i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Battery battery = inv.Battery[iIndex];
            switch (i)
            {
                case EInventoryItem_BATTERY.AVAILABILITY:
                    return(battery.Availability);
                case EInventoryItem_BATTERY.CHEMISTRY:
                    return(battery.Chemistry);
                case EInventoryItem_BATTERY.DESIGNCAPACITY:
                    // Numbers come back as strings and are matched as text. A sequence search for
                    // "5" keeps any value whose text contains that digit, and an exact search
                    // needs the whole text to be equal.
                    return(battery.DesignCapacity);
                case EInventoryItem_BATTERY.DESIGNVOLTAGE:
                    return(battery.DesignVoltage);
                case EInventoryItem_BATTERY.DEVICEID:
                    return(battery.DeviceID);
                case EInventoryItem_BATTERY.ESTIMATEDCHARGEREMAINING:
                    return(battery.EstimatedChargeRemaining);
                case EInventoryItem_BATTERY.ESTIMATEDRUNTIME:
                    return(battery.EstimatedRunTime);
                case EInventoryItem_BATTERY.EXPECTEDBATTERYLIFE:
                    return(battery.ExpectedBatteryLife);
                case EInventoryItem_BATTERY.EXPECTEDLIFE:
                    return(battery.ExpectedLife);
                case EInventoryItem_BATTERY.FULLCHARGECAPACITY:
                    return(battery.FullChargeCapacity);
                case EInventoryItem_BATTERY.MAXRECHARGETIME:
                    return(battery.MaxRechargeTime);
                case EInventoryItem_BATTERY.NAME:
                    return(battery.Name);
                case EInventoryItem_BATTERY.RECHARGETIME:
                    // RECHARGETIME maps to BatteryRechargeTime, not to a property named after the
                    // enum member.
                    return(battery.BatteryRechargeTime);
                case EInventoryItem_BATTERY.STATUS:
                    // STATUS maps to BatteryStatus here, while most other readers use a property
                    // named Status.
                    return(battery.BatteryStatus);
                case EInventoryItem_BATTERY.TIMEONBATTERY:
                    return(battery.TimeOnBattery);
                case EInventoryItem_BATTERY.TIMETOFULLCHARGE:
                    return(battery.TimeToFullCharge);
                default:
                    break;
            }

            // The fallback for an unlisted property value; an empty string matches an empty input
            // in exact search and is excluded from avoid-exact with empty input.
            return returnString;
        }

        /// <summary>
        /// Returns one property of the BIOS entry at iIndex in inv.BIOS. Apart from the identity
        /// fields, most cases read one support flag each; SHADOWING reads ShadowingAllowed. Each
        /// flag is returned exactly as stored and compared as text by the searches, so an
        /// avoid-exact search for one flag value lists every computer whose BIOS entry reports any
        /// other text for it.
        /// </summary>
        private string QueryBIOSInfo(Inventory inv, EInventoryItem_BIOS i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_BIOS bios = inv.BIOS[iIndex];
            switch (i)
            {
                case EInventoryItem_BIOS.IDCODE:
                    return(bios.IDCode);
                case EInventoryItem_BIOS.MANUFACTURER:
                    return(bios.Manufacturer);
                case EInventoryItem_BIOS.NAME:
                    return(bios.Name);
                case EInventoryItem_BIOS.RELEASEDATE:
                    return(bios.ReleaseDate);
                case EInventoryItem_BIOS.STATUS:
                    return(bios.Status);
                case EInventoryItem_BIOS.VERSION:
                    return(bios.Version);
                case EInventoryItem_BIOS.ISASUPPORT:
                    return(bios.ISASupport);
                case EInventoryItem_BIOS.MCASUPPORT:
                    return(bios.MCASupport);
                case EInventoryItem_BIOS.EISASUPPORT:
                    return(bios.EISASupport);
                case EInventoryItem_BIOS.PCISUPPORT:
                    return(bios.PCISupport);
                case EInventoryItem_BIOS.PCMCIASUPPORT:
                    return(bios.PCMCIASupport);
                case EInventoryItem_BIOS.PNPSUPPORT:
                    return(bios.PNPSupport);
                case EInventoryItem_BIOS.APMSUPPORT:
                    return(bios.APMSupport);
                case EInventoryItem_BIOS.UPGRADABLE:
                    return(bios.Upgradable);
                case EInventoryItem_BIOS.SHADOWING:
                    // SHADOWING is the one case in this reader whose property name,
                    // ShadowingAllowed, does not follow the enum member's name.
                    return(bios.ShadowingAllowed);
                case EInventoryItem_BIOS.VLVESASUPPORT:
                    return(bios.VLVESASupport);
                case EInventoryItem_BIOS.ESCDSUPPORT:
                    return(bios.ESCDSupport);
                case EInventoryItem_BIOS.CDBOOTSUPPORT:
                    return(bios.CDBootSupport);
                case EInventoryItem_BIOS.SELECTABLEBOOTSUPPORT:
                    return(bios.SelectableBootSupport);
                case EInventoryItem_BIOS.ISROMSOCKETED:
                    return(bios.IsROMSocketed);
                case EInventoryItem_BIOS.PCMCIABOOTSUPPORT:
                    return(bios.PCMCIABootSupport);
                case EInventoryItem_BIOS.EDDSPECSUPPORT:
                    return(bios.EDDSpecSupport);
                case EInventoryItem_BIOS.FLOPPYNECSUPPORT:
                    return(bios.FloppyNECSupport);
                case EInventoryItem_BIOS.FLOPPYTOSHIBASUPPORT:
                    return(bios.FloppyToshibaSupport);
                case EInventoryItem_BIOS.FLOPPY360KSUPPORT:
                    return(bios.Floppy360kSupport);
                case EInventoryItem_BIOS.FLOPPY1200KSUPPORT:
                    return(bios.Floppy1200kSupport);
                case EInventoryItem_BIOS.FLOPPY720KSUPPORT:
                    return(bios.Floppy720kSupport);
                case EInventoryItem_BIOS.FLOPPY2880KSUPPORT:
                    return(bios.Floppy2880kSupport);
                case EInventoryItem_BIOS.PRINTSCREEN:
                    return(bios.PrintScreenSupport);
                case EInventoryItem_BIOS.KEYBOARDSUPPORT:
                    return(bios.KeyboardSupport);
                case EInventoryItem_BIOS.SERIALSUPPORT:
                    return(bios.SerialSupport);
                case EInventoryItem_BIOS.PRINTERSUPPORT:
                    return(bios.PrinterSupport);
                case EInventoryItem_BIOS.CGAVIDEOSUPPORT:
                    return(bios.CGAVideoSupport);
                case EInventoryItem_BIOS.NECPC98:
                    return(bios.NECPC98);
                case EInventoryItem_BIOS.ACPISUPPORT:
                    return(bios.ACPISupport);
                case EInventoryItem_BIOS.USBLEGACYSUPPORT:
                    return(bios.USBLegacySupport);
                case EInventoryItem_BIOS.AGPSUPPORT:
                    return(bios.AGPSupport);
                case EInventoryItem_BIOS.I20BOOTSUPPORT:
                    return(bios.I20BootSupport);
                case EInventoryItem_BIOS.LS120BOOTSUPPORT:
                    return(bios.LS120BootSupport);
                case EInventoryItem_BIOS.ATAPIZIPDRIVEBOOTSUPPORT:
                    return(bios.ATAPIZipDriveBootSupport);
                case EInventoryItem_BIOS.IEEE1394BOOTSUPPORT:
                    return(bios.IEEE1394BootSupport);
                case EInventoryItem_BIOS.SMARTBATTERYSUPPORT:
                    return(bios.SmartBatterySupport);
                default:
                    break;
            }

        // Reached only when the property value has no case above; the BIOS element was still read,
        // so a bad index would already have thrown.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the CD-ROM drive at iIndex in inv.CDROM, with the index held
        /// below Count by the caller. Every listed enum member reads the property of the same name.
        /// A machine with two drives produces two strings, so a find-all on DRIVE lists each drive
        /// value separately with that machine's name under each.
        /// </summary>
        private string QueryCDROMInfo(Inventory inv, EInventoryItem_CDROM i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_CDROM cdRom = inv.CDROM[iIndex];
            switch (i)
            {
                case EInventoryItem_CDROM.AVAILABILITY:
                    return(cdRom.Availability);
                case EInventoryItem_CDROM.DEVICEID:
                    return(cdRom.DeviceID);
                case EInventoryItem_CDROM.DRIVE:
                    return(cdRom.Drive);
                case EInventoryItem_CDROM.DRIVEINTEGRITY:
                    return(cdRom.DriveIntegrity);
                case EInventoryItem_CDROM.MANUFACTURER:
                    return(cdRom.Manufacturer);
                case EInventoryItem_CDROM.MAXMEDIASIZE:
                    return(cdRom.MaxMediaSize);
                case EInventoryItem_CDROM.MEDIATYPE:
                    return(cdRom.MediaType);
                case EInventoryItem_CDROM.NAME:
                    return(cdRom.Name);
                case EInventoryItem_CDROM.SIZE:
                    return(cdRom.Size);
                case EInventoryItem_CDROM.STATUS:
                    return(cdRom.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string rather than an exception.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the computer-system entry at iIndex in inv.ComputerSystem.
        /// Several names differ from their properties: BOOTUPSTATE reads Bootup, IRSUPPORTED reads
        /// InfraredSupport, POWERMGMNTSUPPORT reads PowerManagementSupport and TOTALPYSICALMEM
        /// reads TotalPhysicalMemory. A computer with one entry in this list gives one string per
        /// query.
        /// </summary>
        private string QueryComputerSystemInfo(Inventory inv, EInventoryItem_COMPUTERSYSTEM i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_ComputerSystem compSystem = inv.ComputerSystem[iIndex];
            switch (i)
            {
                case EInventoryItem_COMPUTERSYSTEM.BOOTUPSTATE:
                    // BOOTUPSTATE maps to the Bootup property.
                    return(compSystem.Bootup);
                case EInventoryItem_COMPUTERSYSTEM.DOMAIN:
                    return(compSystem.Domain);
                case EInventoryItem_COMPUTERSYSTEM.DOMAINROLE:
                    return(compSystem.DomainRole);
                case EInventoryItem_COMPUTERSYSTEM.IRSUPPORTED:
                    return(compSystem.InfraredSupport);
                case EInventoryItem_COMPUTERSYSTEM.MANUFACTURER:
                    return(compSystem.Manufacturer);
                case EInventoryItem_COMPUTERSYSTEM.MODEL:
                    return(compSystem.Model);
                case EInventoryItem_COMPUTERSYSTEM.NAME:
                    return(compSystem.Name);
                case EInventoryItem_COMPUTERSYSTEM.NUMBEROFPROCESSORS:
                    return(compSystem.NumberOfProcessors);
                case EInventoryItem_COMPUTERSYSTEM.POWERMGMNTSUPPORT:
                    return(compSystem.PowerManagementSupport);
                case EInventoryItem_COMPUTERSYSTEM.POWERSTATE:
                    return(compSystem.PowerState);
                case EInventoryItem_COMPUTERSYSTEM.POWERSUPPLYSTATE:
                    return(compSystem.PowerSupplyState);
                case EInventoryItem_COMPUTERSYSTEM.STATUS:
                    return(compSystem.Status);
                case EInventoryItem_COMPUTERSYSTEM.SYSTEMTYPE:
                    return(compSystem.SystemType);
                case EInventoryItem_COMPUTERSYSTEM.THERMALSTATE:
                    return(compSystem.ThermalState);
                case EInventoryItem_COMPUTERSYSTEM.TOTALPYSICALMEM:
                    // TOTALPYSICALMEM is spelled as in the enum and maps to TotalPhysicalMemory;
                    // the enum string passed to Add must use the enum's spelling for Enum.Parse to
                    // accept it.
                    return(compSystem.TotalPhysicalMemory);
                case EInventoryItem_COMPUTERSYSTEM.USERNAME:
                    // Compared as text like every other value, so a sequence search on USERNAME
                    // finds part of the stored name in either case.
                    return(compSystem.UserName);
                case EInventoryItem_COMPUTERSYSTEM.WAKEUPTYPE:
                    return(compSystem.WakeupType);
                default:
                    break;
            }
        
        // Fallback for a property value without a case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the disk at iIndex in inv.DiskDrive, with the index held below
        /// Count by QueryInventory. All listed enum members read the property of the same name,
        /// BYTES and INDEX included.
        /// </summary>
        private string QueryDiskDriveInfo(Inventory inv, EInventoryItem_DISKDRIVE i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_DiskDrive diskDrive = inv.DiskDrive[iIndex];
            switch (i)
            {
                case EInventoryItem_DISKDRIVE.AVAILABILITY:
                    return(diskDrive.Availability);
                case EInventoryItem_DISKDRIVE.BYTES:
                    return(diskDrive.Bytes);
                case EInventoryItem_DISKDRIVE.DEVICEID:
                    return(diskDrive.DeviceID);
                case EInventoryItem_DISKDRIVE.INDEX:
                    // INDEX returns the disk's own stored Index property. It is unrelated to
                    // iIndex, which is only this disk's position in inv.DiskDrive.
                    return(diskDrive.Index);
                case EInventoryItem_DISKDRIVE.INTERFACE:
                    return(diskDrive.Interface);
                case EInventoryItem_DISKDRIVE.MANUFACTURER:
                    return(diskDrive.Manufacturer);
                case EInventoryItem_DISKDRIVE.MAXSIZE:
                    return(diskDrive.MaxSize);
                case EInventoryItem_DISKDRIVE.MEDIATYPE:
                    return(diskDrive.MediaType);
                case EInventoryItem_DISKDRIVE.MODEL:
                    return(diskDrive.Model);
                case EInventoryItem_DISKDRIVE.NAME:
                    return(diskDrive.Name);
                case EInventoryItem_DISKDRIVE.STATUS:
                    return(diskDrive.Status);
                default:
                    break;
            }
        
        // An unlisted property value gives the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the display at iIndex in inv.Display. Each listed member reads
        /// the property of the same name. PIXELSX, PIXELSY, HEIGHT and WIDTH come back as text, so
        /// the searches compare them character by character and never as numbers.
        /// </summary>
        private string QueryDisplayInfo(Inventory inv, EInventoryItem_DISPLAY i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Display display = inv.Display[iIndex];
            switch (i)
            {
                case EInventoryItem_DISPLAY.AVAILABILITY:
                    return(display.Availability);
                case EInventoryItem_DISPLAY.DEVICEID:
                    return(display.DeviceID);
                case EInventoryItem_DISPLAY.DISPLAYTYPE:
                    return(display.DisplayType);
                case EInventoryItem_DISPLAY.HEIGHT:
                    return(display.Height);
                case EInventoryItem_DISPLAY.MANUFACTURER:
                    return(display.Manufacturer);
                case EInventoryItem_DISPLAY.MONITORTYPE:
                    return(display.MonitorType);
                case EInventoryItem_DISPLAY.NAME:
                    return(display.Name);
                case EInventoryItem_DISPLAY.PIXELSX:
                    return(display.PixelsX);
                case EInventoryItem_DISPLAY.PIXELSY:
                    return(display.PixelsY);
                case EInventoryItem_DISPLAY.STATUS:
                    return(display.Status);
                case EInventoryItem_DISPLAY.WIDTH:
                    return(display.Width);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the fan at iIndex in inv.Fan. VARSPEED reads VariableSpeed; the
        /// other cases read properties of the same name as the member. A computer whose inventory
        /// lists no fans never reaches this method.
        /// </summary>
        private string QueryFanInfo(Inventory inv, EInventoryItem_FAN i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Fan fan = inv.Fan[iIndex];
            switch (i)
            {
                case EInventoryItem_FAN.AVAILABILITY:
                    return(fan.Availability);
                case EInventoryItem_FAN.COOLING:
                    return(fan.Cooling);
                case EInventoryItem_FAN.DEVICEID:
                    return(fan.DeviceID);
                case EInventoryItem_FAN.NAME:
                    return(fan.Name);
                case EInventoryItem_FAN.PNPDEVICEID:
                    return(fan.PNPDeviceID);
                case EInventoryItem_FAN.STATUS:
                    return(fan.Status);
                case EInventoryItem_FAN.VARSPEED:
                    // VARSPEED maps to VariableSpeed.
                    return(fan.VariableSpeed);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the heat pipe at iIndex in inv.HeatPipe. All six cases read the
        /// property named after the member. The index comes from QueryInventory and stays below the
        /// list's Count.
        /// </summary>
        private string QueryHeatpipeInfo(Inventory inv, EInventoryItem_HEATPIPE i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_HeatPipe hp = inv.HeatPipe[iIndex];
            switch (i)
            {
                case EInventoryItem_HEATPIPE.AVAILABILITY:
                    return(hp.Availability);
                case EInventoryItem_HEATPIPE.COOLING:
                    return(hp.Cooling);
                case EInventoryItem_HEATPIPE.DEVICEID:
                    return(hp.DeviceID);
                case EInventoryItem_HEATPIPE.NAME:
                    return(hp.Name);
                case EInventoryItem_HEATPIPE.PNPDEVICEID:
                    return(hp.PNPDeviceID);
                case EInventoryItem_HEATPIPE.STATUS:
                    return(hp.Status);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the IDE controller at iIndex in inv.IdeController. MAXCONTROL
        /// reads MaxNumberControlled and PROTOCOL reads ProtocolSupported; the rest read properties
        /// named after the member.
        /// </summary>
        private string QueryIDEInfo(Inventory inv, EInventoryItem_IDECONTROLLER i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_IdeController ideController = inv.IdeController[iIndex];
            switch (i)
            {
                case EInventoryItem_IDECONTROLLER.AVAILABILITY:
                    return(ideController.Availability);
                case EInventoryItem_IDECONTROLLER.CAPTION:
                    return(ideController.Caption);
                case EInventoryItem_IDECONTROLLER.DEVICEID:
                    return(ideController.DeviceID);
                case EInventoryItem_IDECONTROLLER.MANUFACTURER:
                    return(ideController.Manufacturer);
                case EInventoryItem_IDECONTROLLER.MAXCONTROL:
                    // MAXCONTROL maps to MaxNumberControlled.
                    return(ideController.MaxNumberControlled);
                case EInventoryItem_IDECONTROLLER.NAME:
                    return(ideController.Name);
                case EInventoryItem_IDECONTROLLER.PROTOCOL:
                    // PROTOCOL maps to ProtocolSupported.
                    return(ideController.ProtocolSupported);
                case EInventoryItem_IDECONTROLLER.STATUS:
                    return(ideController.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the IEEE 1394 controller at iIndex, read from the inventory's
        /// One_Three_Nine_Four list. The list name differs from the class enum name, and
        /// QueryInventory loops over the same list, so the index stays in range.
        /// </summary>
        private string QueryIEEE1394Info(Inventory inv, EInventoryItem_IEEE1394CONTROLLER i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_IEEE1394Controller ieeController = inv.One_Three_Nine_Four[iIndex];
            switch (i)
            {
                case EInventoryItem_IEEE1394CONTROLLER.AVAILABILITY:
                    return(ieeController.Availability);
                case EInventoryItem_IEEE1394CONTROLLER.DEVICEID:
                    return(ieeController.DeviceID);
                case EInventoryItem_IEEE1394CONTROLLER.MANUFACTURER:
                    return(ieeController.Manufacturer);
                case EInventoryItem_IEEE1394CONTROLLER.NAME:
                    return(ieeController.Name);
                case EInventoryItem_IEEE1394CONTROLLER.STATUS:
                    return(ieeController.Status);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the infrared device at iIndex in inv.IrDevice. All five listed
        /// members read properties of the same name.
        /// </summary>
        private string QueryIRInfo(Inventory inv, EInventoryItem_IRDEVICE i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_IrDevice irDevice = inv.IrDevice[iIndex];
            switch (i)
            {
                case EInventoryItem_IRDEVICE.AVAILABILITY:
                    return(irDevice.Availability);
                case EInventoryItem_IRDEVICE.DEVICEID:
                    return(irDevice.DeviceID);
                case EInventoryItem_IRDEVICE.MANUFACTURER:
                    return(irDevice.Manufacturer);
                case EInventoryItem_IRDEVICE.NAME:
                    return(irDevice.Name);
                case EInventoryItem_IRDEVICE.STATUS:
                    return(irDevice.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the keyboard at iIndex in inv.Keyboard. NUMFUNCKEYS reads
        /// NumberOfFunctionKeys; the other cases read properties named after the member.
        /// </summary>
        private string QueryKeyboardInfo(Inventory inv, EInventoryItem_KEYBOARD i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Keyboard keyboard = inv.Keyboard[iIndex];
            switch (i)
            {
                case EInventoryItem_KEYBOARD.AVAILABILITY:
                    return(keyboard.Availability);
                case EInventoryItem_KEYBOARD.DEVICEID:
                    return(keyboard.DeviceID);
                case EInventoryItem_KEYBOARD.LAYOUT:
                    return(keyboard.Layout);
                case EInventoryItem_KEYBOARD.NAME:
                    return(keyboard.Name);
                case EInventoryItem_KEYBOARD.NUMFUNCKEYS:
                    // NUMFUNCKEYS maps to NumberOfFunctionKeys.
                    return(keyboard.NumberOfFunctionKeys);
                case EInventoryItem_KEYBOARD.STATUS:
                    return(keyboard.Status);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the memory entry at iIndex, read from the MemoryBank list. TYPE
        /// reads MemoryType, and the other cases read properties of the same name. A computer with
        /// four entries gives four strings, so exact match on CAPACITY lists that computer once if
        /// any of the four equals the input.
        /// </summary>
        private string QueryMemoryInfo(Inventory inv, EInventoryItem_MEMORY i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Memory memory = inv.MemoryBank[iIndex];
            switch (i)
            {
                case EInventoryItem_MEMORY.CAPACITY:
                    // Capacity is matched as text: a sequence search for "8" keeps any capacity
                    // whose text contains that digit, such as "128".
                    return(memory.Capacity);
                case EInventoryItem_MEMORY.FORMFACTOR:
                    return(memory.FormFactor);
                case EInventoryItem_MEMORY.HOTSWAPABLE:
                    return(memory.HotSwapable);
                case EInventoryItem_MEMORY.LABEL:
                    return(memory.Label);
                case EInventoryItem_MEMORY.MANUFACTURER:
                    return(memory.Manufacturer);
                case EInventoryItem_MEMORY.MODEL:
                    return(memory.Model);
                case EInventoryItem_MEMORY.NAME:
                    return(memory.Name);
                case EInventoryItem_MEMORY.SERIAL:
                    return(memory.Serial);
                case EInventoryItem_MEMORY.SPEED:
                    return(memory.Speed);
                case EInventoryItem_MEMORY.TYPE:
                    // TYPE maps to MemoryType.
                    return(memory.MemoryType);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the network adapter at iIndex in inv.NetworkAdapter. Several
        /// enum names differ from their properties: DEFAULTGATEWAY reads DefaultIPGateways,
        /// IPFILTERENABLED reads IPFilterSecurityEnabled, IPPORTENABLED reads
        /// IPPortSecurityEnabled, NETCONID reads NetConnectionID, TCPIPNETBIOSOPTION reads
        /// TcpipNetbiosOptions, USEZEROCONFIGURATION reads IPUseZeroBroadcast and
        /// WINSENABLELMHOSTLOOKUP reads WINSEnableLMHostsLookup. Each adapter gives a single string
        /// per query, whatever that property holds.
        /// </summary>
        private string QueryNetworkAdapterInfo(Inventory inv, EInventoryItem_NETWORKADAPTER i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_NetworkAdapter networkAdapter = inv.NetworkAdapter[iIndex];
            switch (i)
            {
                case EInventoryItem_NETWORKADAPTER.AVAILABILITY:
                    return(networkAdapter.Availability);
                case EInventoryItem_NETWORKADAPTER.CAPTION:
                    return(networkAdapter.Caption);
                case EInventoryItem_NETWORKADAPTER.DATABASEPATH:
                    return(networkAdapter.DatabasePath);
                case EInventoryItem_NETWORKADAPTER.DEFAULTGATEWAY:
                    // DEFAULTGATEWAY maps to the plural DefaultIPGateways property and returns it
                    // as one string.
                    return(networkAdapter.DefaultIPGateways);
                case EInventoryItem_NETWORKADAPTER.DESCRIPTION:
                    return(networkAdapter.Description);
                case EInventoryItem_NETWORKADAPTER.DEVICEID:
                    return(networkAdapter.DeviceID);
                case EInventoryItem_NETWORKADAPTER.DHCPENABLED:
                    return(networkAdapter.DHCPEnabled);
                case EInventoryItem_NETWORKADAPTER.DHCPLEASEEXPIRES:
                    return(networkAdapter.DHCPLeaseExpires);
                case EInventoryItem_NETWORKADAPTER.DHCPLEASEOBTAINED:
                    return(networkAdapter.DHCPLeaseObtained);
                case EInventoryItem_NETWORKADAPTER.DHCPSERVER:
                    return(networkAdapter.DHCPServer);
                case EInventoryItem_NETWORKADAPTER.DNSDOMAIN:
                    return(networkAdapter.DNSDomain);
                case EInventoryItem_NETWORKADAPTER.DNSENABLEDFORWINSRESOLUTION:
                    return(networkAdapter.DNSEnabledForWINSResolution);
                case EInventoryItem_NETWORKADAPTER.DNSHOSTNAME:
                    return(networkAdapter.DNSHostName);
                case EInventoryItem_NETWORKADAPTER.IPADDRESS:
                    // The whole stored text is one value: exact match must equal all of it, while
                    // a sequence search can find one address inside it.
                    return(networkAdapter.IPAddress);
                case EInventoryItem_NETWORKADAPTER.IPENABLED:
                    return(networkAdapter.IPEnabled);
                case EInventoryItem_NETWORKADAPTER.IPFILTERENABLED:
                    return(networkAdapter.IPFilterSecurityEnabled);
                case EInventoryItem_NETWORKADAPTER.IPPORTENABLED:
                    return(networkAdapter.IPPortSecurityEnabled);
                case EInventoryItem_NETWORKADAPTER.IPSUBNET:
                    return(networkAdapter.IPSubnet);
                case EInventoryItem_NETWORKADAPTER.IPXENABLED:
                    return(networkAdapter.IPXEnabled);
                case EInventoryItem_NETWORKADAPTER.MACADDRESS:
                    return(networkAdapter.MACAddress);
                case EInventoryItem_NETWORKADAPTER.MANUFACTURER:
                    return(networkAdapter.Manufacturer);
                case EInventoryItem_NETWORKADAPTER.MAXSPEED:
                    return(networkAdapter.MaxSpeed);
                case EInventoryItem_NETWORKADAPTER.NAME:
                    return(networkAdapter.Name);
                case EInventoryItem_NETWORKADAPTER.NETCONID:
                    return(networkAdapter.NetConnectionID);
                case EInventoryItem_NETWORKADAPTER.NETCONSTATUS:
                    return(networkAdapter.NetConnectionStatus);
                case EInventoryItem_NETWORKADAPTER.SERVICENAME:
                    return(networkAdapter.ServiceName);
                case EInventoryItem_NETWORKADAPTER.SPEED:
                    return(networkAdapter.Speed);
                case EInventoryItem_NETWORKADAPTER.STATUS:
                    return(networkAdapter.Status);
                case EInventoryItem_NETWORKADAPTER.TCPIPNETBIOSOPTION:
                    return(networkAdapter.TcpipNetbiosOptions);
                case EInventoryItem_NETWORKADAPTER.TCPNUMBEROFCONNECTIONS:
                    return(networkAdapter.TcpNumberOfConnections);
                case EInventoryItem_NETWORKADAPTER.TYPE:
                    return(networkAdapter.Type);
                case EInventoryItem_NETWORKADAPTER.USEZEROCONFIGURATION:
                    // USEZEROCONFIGURATION maps to IPUseZeroBroadcast; the enum name and property
                    // name differ here.
                    return(networkAdapter.IPUseZeroBroadcast);
                case EInventoryItem_NETWORKADAPTER.WINSENABLELMHOSTLOOKUP:
                    return(networkAdapter.WINSEnableLMHostsLookup);
                case EInventoryItem_NETWORKADAPTER.WINSPRIMARYSERVER:
                    return(networkAdapter.WINSPrimaryServer);
                case EInventoryItem_NETWORKADAPTER.WINSSECONDARYSERVER:
                    return(networkAdapter.WINSSecondaryServer);
                default:
                    break;
            }
        
        // Fallback for a property value without a case above.
        return returnString;
            
        }

        /// <summary>
        /// Returns one property of the operating-system entry at iIndex, read from the
        /// OperatingSystem list. Names that differ: LASTBOOT reads LastBootTime, TIMEZONE reads
        /// CurrentTimeZone, ORGANIZATION reads Organisation, REGUSER reads RegisteredUser,
        /// MAXPROCESSES reads MaximumNumberOfProcesses and FOREGROUNDAPPBOOST reads
        /// ForegroundApplicationBoost. The rest follow the enum member's name.
        /// </summary>
        private string QueryOSInfo(Inventory inv, EInventoryItem_OS i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_OS os = inv.OperatingSystem[iIndex];
            switch (i)
            {
                case EInventoryItem_OS.BOOTDEVICE:
                    return(os.BootDevice);
                case EInventoryItem_OS.BUILDNUMBER:
                    return(os.BuildNumber);
                case EInventoryItem_OS.BUILDTYPE:
                    return(os.BuildType);
                case EInventoryItem_OS.CAPTION:
                    return(os.Caption);
                case EInventoryItem_OS.CODESET:
                    return(os.CodeSet);
                case EInventoryItem_OS.COUNTRYCODE:
                    return(os.CountryCode);
                case EInventoryItem_OS.DATETIME:
                    // DATETIME, like every value, is returned as stored text; the searches never
                    // parse it, so exact match needs the same text and the same format.
                    return(os.DateTime);
                case EInventoryItem_OS.DISTRIBUTED:
                    return(os.Distributed);
                case EInventoryItem_OS.FOREGROUNDAPPBOOST:
                    return(os.ForegroundApplicationBoost);
                case EInventoryItem_OS.FREEPHYSICALMEMORY:
                    return(os.FreePhysicalMemory);
                case EInventoryItem_OS.FREEVIRTUALMEMORY:
                    return(os.FreeVirtualMemory);
                case EInventoryItem_OS.LASTBOOT:
                    return(os.LastBootTime);
                case EInventoryItem_OS.LOCALE:
                    return(os.Locale);
                case EInventoryItem_OS.MANUFACTURER:
                    return(os.Manufacturer);
                case EInventoryItem_OS.MAXPROCESSES:
                    return(os.MaximumNumberOfProcesses);
                case EInventoryItem_OS.NAME:
                    return(os.Name);
                case EInventoryItem_OS.NUMBEROFLICENSEDUSERS:
                    return(os.NumberOfLicensedUsers);
                case EInventoryItem_OS.NUMBEROFPROCESSES:
                    return(os.NumberOfProcesses);
                case EInventoryItem_OS.NUMBEROFUSERS:
                    return(os.NumberOfUsers);
                case EInventoryItem_OS.ORGANIZATION:
                    // ORGANIZATION maps to the Organisation property, spelled differently from the
                    // enum member.
                    return(os.Organisation);
                case EInventoryItem_OS.OSLANGUAGE:
                    return(os.OSLanguage);
                case EInventoryItem_OS.OSSUITE:
                    return(os.OSSuite);
                case EInventoryItem_OS.OSTYPE:
                    return(os.OSType);
                case EInventoryItem_OS.REGUSER:
                    return(os.RegisteredUser);
                case EInventoryItem_OS.SERIALNUMBER:
                    return(os.SerialNumber);
                case EInventoryItem_OS.SERVICEPACKMAJOR:
                    return(os.ServicePackMajorVersion);
                case EInventoryItem_OS.SERVICEPACKMINOR:
                    return(os.ServicePackMinorVersion);
                case EInventoryItem_OS.STATUS:
                    return(os.Status);
                case EInventoryItem_OS.SYSTEMDEVICE:
                    return(os.SystemDevice);
                case EInventoryItem_OS.SYSTEMDIRECTORY:
                    return(os.SystemDirectory);
                case EInventoryItem_OS.TIMEZONE:
                    // TIMEZONE maps to CurrentTimeZone.
                    return(os.CurrentTimeZone);
                case EInventoryItem_OS.VERSION:
                    return(os.Version);
                case EInventoryItem_OS.WINDOWSDIRECTORY:
                    return(os.WindowsDirectory);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the parallel port at iIndex in inv.ParallelPort. All four listed
        /// members read properties of the same name, and a computer with no parallel ports never
        /// reaches this method.
        /// </summary>
        private string QueryParallelPortInfo(Inventory inv, EInventoryItem_PARALLELPORT i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_ParallelPort parallelPort = inv.ParallelPort[iIndex];
            switch (i)
            {
                case EInventoryItem_PARALLELPORT.AVAILABILITY:
                    return(parallelPort.Availability);
                case EInventoryItem_PARALLELPORT.DEVICEID:
                    return(parallelPort.DeviceID);
                case EInventoryItem_PARALLELPORT.NAME:
                    return(parallelPort.Name);
                case EInventoryItem_PARALLELPORT.STATUS:
                    return(parallelPort.Status);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the PCMCIA controller at iIndex, read from the PcmciaController
        /// list. The list name differs from the enum, and QueryInventory loops over the same list
        /// to keep the index in range.
        /// </summary>
        private string QueryPCMCIAInfo(Inventory inv, EInventoryItem_PCMCIA i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_PcmciaController pcmciaController = inv.PcmciaController[iIndex];
            switch (i)
            {
                case EInventoryItem_PCMCIA.AVAILABILITY:
                    return(pcmciaController.Availability);
                case EInventoryItem_PCMCIA.DEVICEID:
                    return(pcmciaController.DeviceID);
                case EInventoryItem_PCMCIA.MANUFACTURER:
                    return(pcmciaController.Manufacturer);
                case EInventoryItem_PCMCIA.NAME:
                    return(pcmciaController.Name);
                case EInventoryItem_PCMCIA.STATUS:
                    return(pcmciaController.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the pointing device at iIndex in inv.PointingDevice. TYPE reads
        /// PointingType; the other cases read properties named after the member. A computer with
        /// both a mouse-like device and a touch-like device reports two strings and can appear
        /// under two entries.
        /// </summary>
        private string QueryPointingDeviceInfo(Inventory inv, EInventoryItem_POINTINGDEVICE i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_PointingDevice pointingDevice = inv.PointingDevice[iIndex];
            switch (i)
            {
                case EInventoryItem_POINTINGDEVICE.AVAILABILITY:
                    return(pointingDevice.Availability);
                case EInventoryItem_POINTINGDEVICE.DEVICEID:
                    return(pointingDevice.DeviceID);
                case EInventoryItem_POINTINGDEVICE.DEVICEINTERFACE:
                    return(pointingDevice.DeviceInterface);
                case EInventoryItem_POINTINGDEVICE.HARDWARETYPE:
                    return(pointingDevice.HardwareType);
                case EInventoryItem_POINTINGDEVICE.MANUFACTURER:
                    return(pointingDevice.Manufacturer);
                case EInventoryItem_POINTINGDEVICE.NAME:
                    return(pointingDevice.Name);
                case EInventoryItem_POINTINGDEVICE.NUMBEROFBUTTONS:
                    return(pointingDevice.NumberOfButtons);
                case EInventoryItem_POINTINGDEVICE.RESOLUTION:
                    return(pointingDevice.Resolution);
                case EInventoryItem_POINTINGDEVICE.SAMPLERATE:
                    return(pointingDevice.SampleRate);
                case EInventoryItem_POINTINGDEVICE.STATUS:
                    return(pointingDevice.Status);
                case EInventoryItem_POINTINGDEVICE.TYPE:
                    // TYPE maps to PointingType.
                    return(pointingDevice.PointingType);
                default:
                    break;
            }
        
        // Fallback for a property value without a case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the portable battery at iIndex in inv.PortableBattery. STATUS
        /// reads BatteryStatus. Unlike the battery reader, this one has a MANUFACTURER case and no
        /// cases for EXPECTEDBATTERYLIFE or RECHARGETIME; any member without a case gives the empty
        /// string.
        /// </summary>
        private string QueryPortableBatteryInfo(Inventory inv, EInventoryItem_PORTABLEBATTERY i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_PortableBattery portableBattery = inv.PortableBattery[iIndex];
            switch (i)
            {
                case EInventoryItem_PORTABLEBATTERY.AVAILABILITY:
                    return(portableBattery.Availability);
                case EInventoryItem_PORTABLEBATTERY.CHEMISTRY:
                    return(portableBattery.Chemistry);
                case EInventoryItem_PORTABLEBATTERY.DESIGNCAPACITY:
                    return(portableBattery.DesignCapacity);
                case EInventoryItem_PORTABLEBATTERY.DESIGNVOLTAGE:
                    return(portableBattery.DesignVoltage);
                case EInventoryItem_PORTABLEBATTERY.DEVICEID:
                    return(portableBattery.DeviceID);
                case EInventoryItem_PORTABLEBATTERY.ESTIMATEDCHARGEREMAINING:
                    return(portableBattery.EstimatedChargeRemaining);
                case EInventoryItem_PORTABLEBATTERY.ESTIMATEDRUNTIME:
                    return(portableBattery.EstimatedRunTime);
                case EInventoryItem_PORTABLEBATTERY.EXPECTEDLIFE:
                    return(portableBattery.ExpectedLife);
                case EInventoryItem_PORTABLEBATTERY.FULLCHARGECAPACITY:
                    return(portableBattery.FullChargeCapacity);
                case EInventoryItem_PORTABLEBATTERY.MANUFACTURER:
                    return(portableBattery.Manufacturer);
                case EInventoryItem_PORTABLEBATTERY.MAXRECHARGETIME:
                    return(portableBattery.MaxRechargeTime);
                case EInventoryItem_PORTABLEBATTERY.NAME:
                    return(portableBattery.Name);
                case EInventoryItem_PORTABLEBATTERY.STATUS:
                    // STATUS maps to BatteryStatus, as in the battery reader.
                    return(portableBattery.BatteryStatus);
                case EInventoryItem_PORTABLEBATTERY.TIMEONBATTERY:
                    return(portableBattery.TimeOnBattery);
                case EInventoryItem_PORTABLEBATTERY.TIMETOFULLCHARGE:
                    return(portableBattery.TimeToFullCharge);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the port connector at iIndex in inv.PortConnector.
        /// INTERNALREFERENCEDESIGNATOR reads IntRefDes; the other three cases read properties named
        /// after the member.
        /// </summary>
        private string QueryPortConnectorInfo(Inventory inv, EInventoryItem_PORTCONNECTOR i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_PortConnector portConnector = inv.PortConnector[iIndex];
            switch (i)
            {
                case EInventoryItem_PORTCONNECTOR.INTERNALREFERENCEDESIGNATOR:
                    // INTERNALREFERENCEDESIGNATOR maps to the IntRefDes property.
                    return(portConnector.IntRefDes);
                case EInventoryItem_PORTCONNECTOR.NAME:
                    return(portConnector.Name);
                case EInventoryItem_PORTCONNECTOR.POWEREDON:
                    return(portConnector.PoweredOn);
                case EInventoryItem_PORTCONNECTOR.STATUS:
                    return(portConnector.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the POTS modem at iIndex in inv.POTSModem. All listed members
        /// read properties of the same name. DRIVERDATE and TIMEOFLASTRESET are matched as stored
        /// text like every other value.
        /// </summary>
        private string QueryPOTSInfo(Inventory inv, EInventoryItem_POTSMODEM i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_POTSModem potsModem = inv.POTSModem[iIndex];
            switch (i)
            {
                case EInventoryItem_POTSMODEM.ANSWERMODE:
                    return(potsModem.AnswerMode);
                case EInventoryItem_POTSMODEM.ATTACHEDTO:
                    return(potsModem.AttachedTo);
                case EInventoryItem_POTSMODEM.AVAILABILITY:
                    return(potsModem.Availability);
                case EInventoryItem_POTSMODEM.DEVICEID:
                    return(potsModem.DeviceID);
                case EInventoryItem_POTSMODEM.DEVICETYPE:
                    return(potsModem.DeviceType);
                case EInventoryItem_POTSMODEM.DIALTYPE:
                    return(potsModem.DialType);
                case EInventoryItem_POTSMODEM.DRIVERDATE:
                    return(potsModem.DriverDate);
                case EInventoryItem_POTSMODEM.MODEL:
                    return(potsModem.Model);
                case EInventoryItem_POTSMODEM.MODEMINFPATH:
                    return(potsModem.ModemInfPath);
                case EInventoryItem_POTSMODEM.PORTSUBCLASS:
                    return(potsModem.PortSubClass);
                case EInventoryItem_POTSMODEM.PREFIX:
                    return(potsModem.Prefix);
                case EInventoryItem_POTSMODEM.PROVIDERNAME:
                    return(potsModem.ProviderName);
                case EInventoryItem_POTSMODEM.RINGSBEFOREANSWER:
                    return(potsModem.RingsBeforeAnswer);
                case EInventoryItem_POTSMODEM.STATUS:
                    return(potsModem.Status);
                case EInventoryItem_POTSMODEM.STRINGFORMAT:
                    return(potsModem.StringFormat);
                case EInventoryItem_POTSMODEM.SUPPORTSCALLBACK:
                    return(potsModem.SupportsCallback);
                case EInventoryItem_POTSMODEM.TIMEOFLASTRESET:
                    return(potsModem.TimeOfLastReset);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the printer at iIndex in inv.Printer. SENTDIRECT reads Direct,
        /// DEFAULTPRINTER reads Default and COLOUR reads Colour; the others follow the member name.
        /// A computer with many printers gives one string per printer, so a find-all on
        /// DEFAULTPRINTER groups each distinct stored text with every computer reporting it.
        /// </summary>
        private string QueryPrinterInfo(Inventory inv, EInventoryItem_PRINTER i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Printer printer = inv.Printer[iIndex];
            switch (i)
            {
                case EInventoryItem_PRINTER.QUEUED:
                    return(printer.Queued);
                case EInventoryItem_PRINTER.SENTDIRECT:
                    // SENTDIRECT maps to the Direct property.
                    return(printer.Direct);
                case EInventoryItem_PRINTER.DEFAULTPRINTER:
                    // DEFAULTPRINTER maps to the Default property.
                    return(printer.Default);
                case EInventoryItem_PRINTER.SHARED:
                    return(printer.Shared);
                case EInventoryItem_PRINTER.HIDDEN:
                    return(printer.Hidden);
                case EInventoryItem_PRINTER.LOCAL:
                    return(printer.Local);
                case EInventoryItem_PRINTER.ENABLEDEVQ:
                    return(printer.EnableDevQ);
                case EInventoryItem_PRINTER.KEEPPRINTEDJOBS:
                    return(printer.KeepPrintedJobs);
                case EInventoryItem_PRINTER.DOCOMPLETEFIRST:
                    return(printer.DoCompleteFirst);
                case EInventoryItem_PRINTER.WORKOFFLINE:
                    return(printer.WorkOffline);
                case EInventoryItem_PRINTER.ENABLEBIDI:
                    return(printer.EnableBIDI);
                case EInventoryItem_PRINTER.RAWONLY:
                    return(printer.RawOnly);
                case EInventoryItem_PRINTER.PUBLISHED:
                    return(printer.Published);
                case EInventoryItem_PRINTER.AVAILABILITY:
                    return(printer.Availability);
                case EInventoryItem_PRINTER.COLLATE:
                    return(printer.Collate);
                case EInventoryItem_PRINTER.COLOUR:
                    return(printer.Colour);
                case EInventoryItem_PRINTER.DEVICEID:
                    return(printer.DeviceID);
                case EInventoryItem_PRINTER.DRIVERNAME:
                    return(printer.DriverName);
                case EInventoryItem_PRINTER.DRIVERVERSION:
                    return(printer.DriverVersion);
                case EInventoryItem_PRINTER.DUPLEX:
                    return(printer.Duplex);
                case EInventoryItem_PRINTER.HORIZONTALRESOLUTION:
                    return(printer.HorizontalResolution);
                case EInventoryItem_PRINTER.ICMINTENT:
                    return(printer.ICMIntent);
                case EInventoryItem_PRINTER.ICMMETHOD:
                    return(printer.ICMMethod);
                case EInventoryItem_PRINTER.MEDIATYPE:
                    return(printer.MediaType);
                case EInventoryItem_PRINTER.NAME:
                    return(printer.Name);
                case EInventoryItem_PRINTER.NETWORK:
                    return(printer.Network);
                case EInventoryItem_PRINTER.ORIENTATION:
                    return(printer.Orientation);
                case EInventoryItem_PRINTER.PAPERSIZE:
                    return(printer.PaperSize);
                case EInventoryItem_PRINTER.PORTNAME:
                    return(printer.PortName);
                case EInventoryItem_PRINTER.PRINTERSTATUS:
                    return(printer.PrinterStatus);
                case EInventoryItem_PRINTER.PRINTPROCESSOR:
                    return(printer.PrintProcessor);
                case EInventoryItem_PRINTER.SCALE:
                    return(printer.Scale);
                case EInventoryItem_PRINTER.SERVERNAME:
                    return(printer.ServerName);
                case EInventoryItem_PRINTER.TRUETYPEOPTION:
                    return(printer.TrueTypeOption);
                case EInventoryItem_PRINTER.VERTICALRESOLUTION:
                    return(printer.VerticalResolution);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the processor at iIndex in inv.Processor. All listed members
        /// read properties of the same name. On a computer whose inventory lists several
        /// processors, each one contributes its own string to the search.
        /// </summary>
        private string QueryProcessorInfo(Inventory inv, EInventoryItem_PROCESSOR i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Processor processor = inv.Processor[iIndex];
            switch (i)
            {
                case EInventoryItem_PROCESSOR.ARCHITECTURE:
                    return(processor.Architecture);
                case EInventoryItem_PROCESSOR.AVAILABILITY:
                    return(processor.Availability);
                case EInventoryItem_PROCESSOR.CAPTION:
                    return(processor.Caption);
                case EInventoryItem_PROCESSOR.CPUSTATUS:
                    return(processor.CpuStatus);
                case EInventoryItem_PROCESSOR.CURRENTCLOCKSPEED:
                    // Clock speeds are matched as text, so a sequence search for "2" keeps any
                    // speed whose text contains that digit.
                    return(processor.CurrentClockSpeed);
                case EInventoryItem_PROCESSOR.CURRENTVOLTAGE:
                    return(processor.CurrentVoltage);
                case EInventoryItem_PROCESSOR.DEVICEID:
                    return(processor.DeviceID);
                case EInventoryItem_PROCESSOR.FAMILY:
                    return(processor.Family);
                case EInventoryItem_PROCESSOR.MANUFACTURER:
                    return(processor.Manufacturer);
                case EInventoryItem_PROCESSOR.MAXCLOCKSPEED:
                    return(processor.MaxClockSpeed);
                case EInventoryItem_PROCESSOR.NAME:
                    return(processor.Name);
                case EInventoryItem_PROCESSOR.PROCESSORID:
                    return(processor.ProcessorId);
                case EInventoryItem_PROCESSOR.PROCESSORTYPE:
                    return(processor.ProcessorType);
                case EInventoryItem_PROCESSOR.REVISION:
                    return(processor.Revision);
                case EInventoryItem_PROCESSOR.ROLE:
                    return(processor.Role);
                case EInventoryItem_PROCESSOR.SOCKETDESIGNATION:
                    return(processor.SocketDesignation);
                case EInventoryItem_PROCESSOR.STATUS:
                    return(processor.Status);
                case EInventoryItem_PROCESSOR.VERSION:
                    return(processor.Version);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the installed product at iIndex in inv.Product. All five cases
        /// read properties named after the member. A computer can list many products, so a sequence
        /// search on NAME can put that computer under many entries, one for each distinct product
        /// name containing the input.
        /// </summary>
        private string QueryProductInfo(Inventory inv, EInventoryItem_PRODUCT i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Product product = inv.Product[iIndex];
            switch (i)
            {
                case EInventoryItem_PRODUCT.INSTALLLOCATION:
                    return(product.InstallLocation);
                case EInventoryItem_PRODUCT.NAME:
                    return(product.Name);
                case EInventoryItem_PRODUCT.UNINSTALLSTRING:
                    return(product.UninstallString);
                case EInventoryItem_PRODUCT.VENDOR:
                    return(product.Vendor);
                case EInventoryItem_PRODUCT.VERSION:
                    return(product.Version);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the refrigeration device at iIndex in inv.Refrigeration. All six
        /// cases read properties named after the member.
        /// </summary>
        private string QueryRefrigerationInfo(Inventory inv, EInventoryItem_REFRIGERATION i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Refrigeration refrigeration = inv.Refrigeration[iIndex];
            switch (i)
            {
                case EInventoryItem_REFRIGERATION.ACTIVECOOLING:
                    return(refrigeration.ActiveCooling);
                case EInventoryItem_REFRIGERATION.AVAILABILITY:
                    return(refrigeration.Availability);
                case EInventoryItem_REFRIGERATION.DEVICEID:
                    return(refrigeration.DeviceID);
                case EInventoryItem_REFRIGERATION.NAME:
                    return(refrigeration.Name);
                case EInventoryItem_REFRIGERATION.PNPDEVICEID:
                    return(refrigeration.PNPDeviceID);
                case EInventoryItem_REFRIGERATION.STATUS:
                    return(refrigeration.Status);
                default:
                    break;
            }
        
        // Fallback for a property value without a case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the SCSI controller at iIndex in inv.ScsiController.
        /// MAXTRANSFERATE, spelled as in the enum, reads MaxTransferRate; the other cases follow
        /// the member name.
        /// </summary>
        private string QuerySCSIInfo(Inventory inv, EInventoryItem_SCSICONTROLLER i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_ScsiController scsiController = inv.ScsiController[iIndex];
            switch (i)
            {
                case EInventoryItem_SCSICONTROLLER.AVAILABILITY:
                    return(scsiController.Availability);
                case EInventoryItem_SCSICONTROLLER.CAPTION:
                    return(scsiController.Caption);
                case EInventoryItem_SCSICONTROLLER.DEVICEID:
                    return(scsiController.DeviceID);
                case EInventoryItem_SCSICONTROLLER.DRIVERNAME:
                    return(scsiController.DriverName);
                case EInventoryItem_SCSICONTROLLER.HARDWAREVERSION:
                    return(scsiController.HardwareVersion);
                case EInventoryItem_SCSICONTROLLER.MANUFACTURER:
                    return(scsiController.Manufacturer);
                case EInventoryItem_SCSICONTROLLER.MAXTRANSFERATE:
                    // MAXTRANSFERATE maps to MaxTransferRate; the string passed to Add must use
                    // the enum's spelling.
                    return(scsiController.MaxTransferRate);
                case EInventoryItem_SCSICONTROLLER.NAME:
                    return(scsiController.Name);
                case EInventoryItem_SCSICONTROLLER.PROTECTIONMANAGEMENT:
                    return(scsiController.ProtectionManagement);
                case EInventoryItem_SCSICONTROLLER.PROTOCOLSUPPORTED:
                    return(scsiController.ProtocolSupported);
                case EInventoryItem_SCSICONTROLLER.STATUS:
                    return(scsiController.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the serial port at iIndex in inv.SerialPort. All listed members
        /// read properties of the same name. A computer with two ports gives two strings and can
        /// appear under two entries.
        /// </summary>
        private string QuerySerialPortInfo(Inventory inv, EInventoryItem_SERIALPORT i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_SerialPort serialPort = inv.SerialPort[iIndex];
            switch (i)
            {
                case EInventoryItem_SERIALPORT.AVAILABILITY:
                    return(serialPort.Availability);
                case EInventoryItem_SERIALPORT.DEVICEID:
                    return(serialPort.DeviceID);
                case EInventoryItem_SERIALPORT.MAXBAUDRATE:
                    return(serialPort.MaxBaudRate);
                case EInventoryItem_SERIALPORT.NAME:
                    return(serialPort.Name);
                case EInventoryItem_SERIALPORT.PROTOCOLSUPPORTED:
                    return(serialPort.ProtocolSupported);
                case EInventoryItem_SERIALPORT.PROVIDERTYPE:
                    return(serialPort.ProviderType);
                case EInventoryItem_SERIALPORT.STATUS:
                    return(serialPort.Status);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the sound device at iIndex in inv.Sound. All five cases read
        /// properties named after the member.
        /// </summary>
        private string QuerySoundInfo(Inventory inv, EInventoryItem_SOUND i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_Sound sound = inv.Sound[iIndex];
            switch (i)
            {
                case EInventoryItem_SOUND.AVAILABILITY:
                    return(sound.Availability);
                case EInventoryItem_SOUND.DEVICEID:
                    return(sound.DeviceID);
                case EInventoryItem_SOUND.MANUFACTURER:
                    return(sound.Manufacturer);
                case EInventoryItem_SOUND.NAME:
                    return(sound.Name);
                case EInventoryItem_SOUND.STATUS:
                    return(sound.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the system enclosure at iIndex in inv.SystemEnclosure.
        /// NUMBEROFPOWERCHORDS, spelled as in the enum, reads NumberOfPowerCords; the other cases
        /// follow the member name.
        /// </summary>
        private string QuerySystemEnclosureInfo(Inventory inv, EInventoryItem_SYSTEMENCLOSURE i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_SystemEnclosure systemEnclosure = inv.SystemEnclosure[iIndex];
            switch (i)
            {
                case EInventoryItem_SYSTEMENCLOSURE.AUDIBLEALARM:
                    return(systemEnclosure.AudibleAlarm);
                case EInventoryItem_SYSTEMENCLOSURE.CABLEMANAGEMENTSTRATEGY:
                    return(systemEnclosure.CableManagementStrategy);
                case EInventoryItem_SYSTEMENCLOSURE.HEATGENERATION:
                    return(systemEnclosure.HeatGeneration);
                case EInventoryItem_SYSTEMENCLOSURE.LOCKPRESENT:
                    return(systemEnclosure.LockPresent);
                case EInventoryItem_SYSTEMENCLOSURE.MANUFACTURER:
                    return(systemEnclosure.Manufacturer);
                case EInventoryItem_SYSTEMENCLOSURE.MODEL:
                    return(systemEnclosure.Model);
                case EInventoryItem_SYSTEMENCLOSURE.NAME:
                    return(systemEnclosure.Name);
                case EInventoryItem_SYSTEMENCLOSURE.NUMBEROFPOWERCHORDS:
                    // NUMBEROFPOWERCHORDS maps to NumberOfPowerCords.
                    return(systemEnclosure.NumberOfPowerCords);
                case EInventoryItem_SYSTEMENCLOSURE.STATUS:
                    return(systemEnclosure.Status);
                case EInventoryItem_SYSTEMENCLOSURE.TAG:
                    return(systemEnclosure.Tag);
                case EInventoryItem_SYSTEMENCLOSURE.VISIBLEALARM:
                    return(systemEnclosure.VisibleAlarm);
                default:
                    break;
            }
        
        // Fallback for a property value without a case above.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the USB controller at iIndex in inv.UsbController. All five
        /// cases read properties of the same name. A computer with several controllers reports one
        /// string each, and duplicates among them name the computer once under that value.
        /// </summary>
        private string QueryUSBInfo(Inventory inv, EInventoryItem_USBCONTROLLER i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_UsbController usbController = inv.UsbController[iIndex];
            switch (i)
            {
                case EInventoryItem_USBCONTROLLER.AVAILABILITY:
                    return(usbController.Availability);
                case EInventoryItem_USBCONTROLLER.DEVICEID:
                    return(usbController.DeviceID);
                case EInventoryItem_USBCONTROLLER.MANUFACTURER:
                    return(usbController.Manufacturer);
                case EInventoryItem_USBCONTROLLER.NAME:
                    return(usbController.Name);
                case EInventoryItem_USBCONTROLLER.STATUS:
                    return(usbController.Status);
                default:
                    break;
            }
        
        // An unlisted property value yields the empty string.
        return returnString;
        }

        /// <summary>
        /// Returns one property of the video adapter at iIndex in inv.VideoAdapter. All listed
        /// members read properties named after the member. ADAPTERRAM and the refresh rates come
        /// back as text and are compared as text by every search.
        /// </summary>
        private string QueryVideoAdapterInfo(Inventory inv, EInventoryItem_VIDEOADAPTER i, int iIndex)
        {
            string returnString = "";
            InventoryInfo_VideoAdapter videoAdapter = inv.VideoAdapter[iIndex];
            switch (i)
            {
                case EInventoryItem_VIDEOADAPTER.ADAPTERDACTYPE:
                    return(videoAdapter.AdapterDACType);
                case EInventoryItem_VIDEOADAPTER.ADAPTERRAM:
                    return(videoAdapter.AdapterRAM);
                case EInventoryItem_VIDEOADAPTER.AVAILABILITY:
                    return(videoAdapter.Availability);
                case EInventoryItem_VIDEOADAPTER.CURRENTREFRESHRATE:
                    return(videoAdapter.CurrentRefreshRate);
                case EInventoryItem_VIDEOADAPTER.DESCRIPTION:
                    return(videoAdapter.Description);
                case EInventoryItem_VIDEOADAPTER.DEVICEID:
                    return(videoAdapter.DeviceID);
                case EInventoryItem_VIDEOADAPTER.DRIVERDATE:
                    return(videoAdapter.DriverDate);
                case EInventoryItem_VIDEOADAPTER.DRIVERVERSION:
                    return(videoAdapter.DriverVersion);
                case EInventoryItem_VIDEOADAPTER.MAXREFRESHRATE:
                    return(videoAdapter.MaxRefreshRate);
                case EInventoryItem_VIDEOADAPTER.MINREFRESHRATE:
                    return(videoAdapter.MinRefreshRate);
                case EInventoryItem_VIDEOADAPTER.MONOCHROME:
                    return(videoAdapter.Monochrome);
                case EInventoryItem_VIDEOADAPTER.NAME:
                    return(videoAdapter.Name);
                case EInventoryItem_VIDEOADAPTER.PROTOCOLSUPPORTED:
                    return(videoAdapter.ProtocolSupported);
                case EInventoryItem_VIDEOADAPTER.STATUS:
                    return(videoAdapter.Status);
                case EInventoryItem_VIDEOADAPTER.VIDEOARCHITECTURE:
                    return(videoAdapter.VideoArchitecture);
                case EInventoryItem_VIDEOADAPTER.VIDEOMEMORYTYPE:
                    return(videoAdapter.VideoMemoryType);
                case EInventoryItem_VIDEOADAPTER.VIDEOMODEDESCRIPTION:
                    return(videoAdapter.VideoModeDescription);
                case EInventoryItem_VIDEOADAPTER.VIDEOPROCESSOR:
                    return(videoAdapter.VideoProcessor);
                default:
                    break;
            }
        
        // Fallback for a property value with no case above; like the other readers, it hands the
        // empty string to the search, which treats it as an ordinary value.
        return returnString;
        }

        #endregion
    }
}
