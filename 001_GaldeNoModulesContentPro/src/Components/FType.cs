namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// Field types by their ContentPro_Types id (0 bool, 1 int, 2 text, 3 image, 4 rich text,
    /// 8 select, 10 checkbox list, 11 radio list).
    /// </summary>
    public enum FType
    {
        checkbox = 0,
        integer = 1,
        text = 2,
        file = 3,
        html = 4,
        box = 8,
        combo = 10,
        radio = 11
    }

    /// <summary>
    /// Field set types by FSetTypeID: 1 is a content (list) set.
    /// </summary>
    public enum FSetType
    {
        blog = 1
    }
}
