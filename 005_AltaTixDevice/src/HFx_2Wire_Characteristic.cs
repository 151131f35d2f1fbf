
/*
 * HC2Characteristic with the Rs485Address capability switched off; the HF32, HF42 and TF52_V2
 * types install it.
 */
namespace AltaTix.Device
{
    public class HFx_2Wire_Characteristic : HC2Characteristic
    {
        public override bool Rs485Address => false;
    }
}
