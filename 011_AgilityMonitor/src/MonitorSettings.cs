/// <summary>
/// Percentage thresholds read from command-line JSON: usage at or above a Max value gives Danger,
/// and usage at or above Min but below Max gives Warning.
/// </summary>
public sealed class MonitorSettings
{
	public int RamMinLevel
	{
		get
		{
			return this.ramMinLevel;
		}
		set
		{
			this.ramMinLevel = value;
		}
	}

	public int RamMaxLevel
	{
		get
		{
			return this.ramMaxLevel;
		}
		set
		{
			this.ramMaxLevel = value;
		}
	}

	public int CpuMinLevel
	{
		get
		{
			return this.cpuMinLevel;
		}
		set
		{
			this.cpuMinLevel = value;
		}
	}

	public int CpuMaxLevel
	{
		get
		{
			return this.cpuMaxLevel;
		}
		set
		{
			this.cpuMaxLevel = value;
		}
	}

	private int ramMinLevel;

	private int ramMaxLevel;

	private int cpuMinLevel;

	private int cpuMaxLevel;
}
