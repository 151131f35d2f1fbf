namespace AltaTix.Device
{
    /// <summary>
    /// Driver version of the HF5A-2L handheld controller; its powerless driver adds 100, as HF5A (1/101) and TF5A (16/116) do.
    /// </summary>
    public static class V5HandheldControllerProperties
    {
        public const int DEVICE_VERSION = 1;
    }
}
