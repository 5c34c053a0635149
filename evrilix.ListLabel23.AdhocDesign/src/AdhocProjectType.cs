/*
 * Lists the ad-hoc project kinds, with zero meaning the kind is unknown.
 */
namespace evrilix.ListLabel23.AdhocDesign
{
	public enum AdhocProjectType
	{
		Unknown = 0,
		SimpleTable = 1,
		SimpleChart = 2
	}
}
