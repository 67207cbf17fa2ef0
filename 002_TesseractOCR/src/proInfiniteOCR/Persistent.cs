namespace proInfiniteOCR
{
    /// <summary>
    /// Persistent settings held by Config. Its callers only create it.
    /// </summary>
    class Persistent
    {
    }
}
