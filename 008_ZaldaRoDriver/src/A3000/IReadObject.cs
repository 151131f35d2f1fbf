/*
 * Contract: provide a read command, then accept the returned data string.
 */
namespace ZaldaRo.Driver.A3000
{
    public interface IReadObject
    {
        string ReadCommand { get; }

        void SetData(string data);
    }
}
