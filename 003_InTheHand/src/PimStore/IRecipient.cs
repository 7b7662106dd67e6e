/*
 * Reads and sets a native recipient's fields through ComObject. The address setter goes through
 * Invoke, while address and name are read as BSTR properties. Recipient reads its Name and Address
 * through this wrapper when it is built from one.
 */
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using VarEnum = InTheHand.Runtime.InteropServices.VarEnum;

namespace InTheHand.PimStore {
	internal class IRecipient : ComObject {
	

        public void put_Address(string pwsz)
        {
            int __methodIndex = 28;
            object[] __args = new object[] { pwsz };
            base.Invoke(__methodIndex, __args);
        }
		// special case the parameter
		public void get_Address(out string ppwsz)
        {
            ppwsz = (string)base.PropertyGet(32, VarEnum.VT_BSTR);
        }
        
		// special case the parameter
        public void get_Name(out string ppwsz)
        {
            ppwsz = (string)base.PropertyGet(36, VarEnum.VT_BSTR);
        }
		
	}
}
