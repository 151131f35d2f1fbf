/*
 * Contract for numbered test commands with parameter, delay, settable result.
 */
namespace ZaldaRo.Driver.A3000
{
    public interface ITestCommand
    {
        int Number { get; }
        int Delay { get; }

        string Parameter { get; }
        string Result { get; set; }
    }
}
