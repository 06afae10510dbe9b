// Stand-in for cAnalyserConsts of the scan-side library.

/// <summary>Constants of the scan analysis.</summary>
public static class cAnalyserConsts
{
    /// <summary>
    /// Row of each clock hour (index 0..11, 0 = 12 o'clock) as a fraction of the height of an
    /// unrolled side scan, which starts at 6 o'clock and runs with the hours: 6 -> 0, 9 -> 0.25,
    /// 12 -> 0.5, 3 -> 0.75.
    /// </summary>
    public static readonly float[] TIME2PIXEL = { 0.5f, 7 / 12f, 8 / 12f, 0.75f, 10 / 12f, 11 / 12f, 0f, 1 / 12f, 2 / 12f, 0.25f, 4 / 12f, 5 / 12f };
}
