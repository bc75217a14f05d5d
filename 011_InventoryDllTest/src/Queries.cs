/*
 * Holds query results as plain data. QueryResult keeps a query's input string, info, member to
 * search and type, together with a list of SingleQueryResult entries, each of which pairs a
 * returned string with a list of PC names.
 */
using System.Collections.Generic;
using System.Management;

namespace InventoryDllTest
{
    public class SingleQueryResult
    {
        private List<string> _listPCNames;
        private string _strReturnedString;

        public List<string> PCNames { get { return _listPCNames; } set { _listPCNames = value; } }
        public string ReturnedString { get { return _strReturnedString; } set { _strReturnedString = value; } }

        /// <summary>
        /// PCNames starts as an empty list so names can be added at once, although the setter can
        /// still replace it with null.
        /// </summary>
        public SingleQueryResult()
        {
            _listPCNames = new List<string>();
        }
    }/*SingleResult*/

    public class QueryResult
    {
        private List<SingleQueryResult> _listSingleQueryResult;
        private string _strInfo;
        private string _strInfoMember;
        private EQueryType _Type;
        private string _strInputString;

        public List<SingleQueryResult> SingleResults { get { return _listSingleQueryResult; } set { _listSingleQueryResult = value; } }
        public string Info { get { return _strInfo; } set { _strInfo = value; } }
        public string MemberToSearch { get { return _strInfoMember; } set { _strInfoMember = value; } }
        public string InputString { get { return _strInputString; } set { _strInputString = value; } }
        public EQueryType QueryType { get { return _Type; } set { _Type = value; } }

        /// <summary>
        /// Starts with no single results and QueryType_NONE; the string members stay null until
        /// they are set.
        /// </summary>
        public QueryResult()
        {
            _listSingleQueryResult = new List<SingleQueryResult>();
            _Type = EQueryType.QueryType_NONE;
        }
    }/*QueryResult*/
}
