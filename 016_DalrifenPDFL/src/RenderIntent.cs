namespace Dalrifen.PDFL
{
    /// <summary>
    /// A color management intent, which affects the display of colors on the source and target devices.
    /// </summary>
    public enum RenderIntent
    {
        /// <summary>
        /// Perceptual rendering intent.
        /// </summary>
        Perceptual = 0,

        /// <summary>
        /// Relative colorimetric rendering intent.
        /// </summary>
        RelColorimetric = 1,

        /// <summary>
        /// Saturation rendering intent.
        /// </summary>
        Saturation = 2,

        /// <summary>
        /// Absolute colorimetric rendering intent.
        /// </summary>
        AbsColorimetric = 3,

        /// <summary>
        /// Use the profile's rendering intent in rendering an image. 
        /// </summary>
        UseProfileIntent = 4,

        /// <summary>
        /// Use the graphics rendering intent.
        /// </summary>
        UseGStateIntent = 5
    }
}
