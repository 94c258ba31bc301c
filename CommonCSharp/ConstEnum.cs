namespace CommonCSharp.Const
{
    /// <summary>Kind of constant list; GljConst passes the value as @Sort (GljConst.Sort).</summary>
    public enum ConstEnum
    {
        Ration = 1,
        Adjust = 2,
        watercost = 3
    }
}
