// Stand-in for clsMath of the scan-side library: clamping, and comb sort returning the median.

/// <summary>Small numeric helpers.</summary>
public static class clsMath
{
    public static int Clamp(int value, int min, int max) { return value < min ? min : (value > max ? max : value); }

    public static float Clamp(float value, float min, float max) { return value < min ? min : (value > max ? max : value); }

    /// <summary>Sorts the array ascending (comb sort) and returns its median, the element at Length/2.</summary>
    public static int Combsort(int[] a)
    {
        int gap = a.Length; bool swapped = true;
        while (gap > 1 || swapped)
        {
            gap = gap * 10 / 13; if (gap < 1) gap = 1;
            swapped = false;
            for (int i = 0; i + gap < a.Length; i++)
                if (a[i] > a[i + gap]) { int t = a[i]; a[i] = a[i + gap]; a[i + gap] = t; swapped = true; }
        }
        return a[a.Length / 2];
    }

    /// <summary>Sorts the array ascending (comb sort) and returns its median, the element at Length/2.</summary>
    public static float Combsort(float[] a)
    {
        int gap = a.Length; bool swapped = true;
        while (gap > 1 || swapped)
        {
            gap = gap * 10 / 13; if (gap < 1) gap = 1;
            swapped = false;
            for (int i = 0; i + gap < a.Length; i++)
                if (a[i] > a[i + gap]) { float t = a[i]; a[i] = a[i + gap]; a[i + gap] = t; swapped = true; }
        }
        return a[a.Length / 2];
    }

    /// <summary>
    /// Sorts the first n columns of a two-row table ascending by the given row (0 or 1), moving
    /// both rows of a column together.
    /// </summary>
    public static void Combsort(ref float[,] a, int n, int row)
    {
        int other = 1 - row;
        int gap = n; bool swapped = true;
        while (gap > 1 || swapped)
        {
            gap = gap * 10 / 13; if (gap < 1) gap = 1;
            swapped = false;
            for (int i = 0; i + gap < n; i++)
                if (a[row, i] > a[row, i + gap])
                {
                    float t = a[row, i]; a[row, i] = a[row, i + gap]; a[row, i + gap] = t;
                    t = a[other, i]; a[other, i] = a[other, i + gap]; a[other, i + gap] = t;
                    swapped = true;
                }
        }
    }
}
