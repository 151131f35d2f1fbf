/*
 * HC2 capabilities with factory data switched off.
 */
namespace AltaTix.Device
{
	public class HC2A_AW_Characteristic : HC2Characteristic
	{
		public override bool HasFactoryData { get { return false; } }
	}
}
