using System;

/// <summary>
/// Window placement and size settings
/// </summary>
[Serializable]
public class FormSettings
{
    /// <summary>
    /// Gets or sets the window state.
    /// </summary>
    /// <value>The state of the window.</value>
    public string WindowState
    {
        get;
        set;
    }

    /// <summary>
    /// Gets or sets the left.
    /// </summary>
    /// <value>The left.</value>
    public int Left
    {
        get;
        set;
    }

    /// <summary>
    /// Gets or sets the top.
    /// </summary>
    /// <value>The top.</value>
    public int Top
    {
        get;
        set;
    }

    /// <summary>
    /// Gets or sets the width.
    /// </summary>
    /// <value>The width.</value>
    public int Width
    {
        get;
        set;
    }

    /// <summary>
    /// Gets or sets the height.
    /// </summary>
    /// <value>The height.</value>
    public int Height
    {
        get;
        set;
    }
}
