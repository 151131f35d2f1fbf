/*
 * Wraps an object that supplies write commands and matching data strings. Read pairs them index by
 * index into lines made of the command, a space and the data.
 */
using IxlaVia;

namespace DeviceSimulator;

public class IxlaViaProperty1<T> where T : IReadProperty, IWriteProperty
{
    private T _Base;

    public IxlaViaProperty1(T baseInstance)
    {
        _Base = baseInstance;
    }

    public List<string> Read()
    {
        List<string> result = new();
        string[] address = _Base.WriteCommand;
        string[] data = _Base.GetData();
        // Requires GetData to return at least as many entries as WriteCommand.
        for (int i = 0; i < address.Length; i++)
        {
            result.Add(address[i] + " " + data[i]);
        }

        return result;
    }
}
