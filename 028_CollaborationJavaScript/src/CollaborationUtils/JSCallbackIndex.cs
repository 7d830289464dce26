namespace CollaborationUtils
{
    public enum JSCallbackIndex
    {
        /// <summary>
        /// The value is explicit so adding entries does not renumber it.
        /// </summary>
        HomePageActivated = 0,
        DocumentActivated = 1
    }

}
