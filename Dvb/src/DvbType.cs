/*
 * Names the known channel list sources, with Unknown as zero.
 */
namespace Dvb
{
	public enum DvbType
	{
		Unknown = 0,
		ProgDvb,
		DvbDream,
		HispaDvb,
		WatchTvPro
	};
}
