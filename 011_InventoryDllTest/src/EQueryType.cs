/*
 * Names the ways a query can match or avoid values; QueryType_NONE is first, so it is the zero
 * default.
 */
namespace InventoryDllTest {
	public enum EQueryType {
		QueryType_NONE,
		QueryType_MATCHEXACT,
		QueryType_MATCHSEQ,
		QueryType_AVOIDEXACT,
		QueryType_AVOIDSEQ,
		QueryType_FINDALL
	};
} //end namespace
