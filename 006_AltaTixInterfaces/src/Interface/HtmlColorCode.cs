/*
 * Immutable pair of light and dark color strings, set through the constructor or the init
 * accessors. A default instance of the struct leaves both strings null.
 */
namespace AltaTix.Interfaces.Interface
{
    public readonly struct HtmlColorCode
    {
        private readonly string _light;
        private readonly string _dark;

        public HtmlColorCode(string light, string dark)
        {
            _light = light;
            _dark = dark;
        }

        public string Light
        {
            get { return _light; }
            init { _light = value; }
        }

        public string Dark
        {
            get { return _dark; }
            init { _dark = value; }
        }
    }
}
