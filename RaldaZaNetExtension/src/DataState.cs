namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 数据状态。
    /// </summary>
    public enum DataState : byte
    {
        //
        // 摘要:
        //     未更改
        Unchanged,
        //
        // 摘要:
        //     已添加
        Added,
        //
        // 摘要:
        //     已删除
        Deleted,
        //
        // 摘要:
        //     已修改
        Modified
    }
}
