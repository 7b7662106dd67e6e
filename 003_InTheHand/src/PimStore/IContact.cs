/*
 * Reads a Pocket Outlook contact's string fields and Oid, and triggers Delete and Display, by
 * calling the native object at fixed offsets through ComObject. Each getter asks PropertyGet for a
 * BSTR (or a 4-byte integer for the Oid) and casts the boxed result. Contact calls these methods
 * to back its properties.
 */
using System;
using InTheHand.Runtime.InteropServices;
using VarEnum = InTheHand.Runtime.InteropServices.VarEnum;

namespace InTheHand.PimStore {
    /// <summary>
    /// Getter offsets rise by 4 in interface order from 28 (Birthday) to 224; the setters follow
    /// from 228 in the same order, then Save, Delete, Copy, Display and get_Oid from 428.
    /// </summary>
    internal class IContact : ComObject {
        public void get_BusinessFaxNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(36, VarEnum.VT_BSTR); }
        public void get_Email1Address(out string ppwsz) { ppwsz = (string)base.PropertyGet(48, VarEnum.VT_BSTR); }
        public void get_MobileTelephoneNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(52, VarEnum.VT_BSTR); }
        public void get_PagerNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(60, VarEnum.VT_BSTR); }
        public void get_BusinessTelephoneNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(64, VarEnum.VT_BSTR); }
        public void get_HomeTelephoneNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(72, VarEnum.VT_BSTR); }
        public void get_Email2Address(out string ppwsz) { ppwsz = (string)base.PropertyGet(76, VarEnum.VT_BSTR); }
        public void get_Email3Address(out string ppwsz) { ppwsz = (string)base.PropertyGet(84, VarEnum.VT_BSTR); }
        public void get_Home2TelephoneNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(88, VarEnum.VT_BSTR); }
        public void get_HomeFaxNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(92, VarEnum.VT_BSTR); }
        public void get_CarTelephoneNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(96, VarEnum.VT_BSTR); }
        public void get_Business2TelephoneNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(120, VarEnum.VT_BSTR); }
        /// <summary>
        /// The offsets skip the getters that are not wrapped; for example FileAs at 208 lies (208 -
        /// 28) / 4 = 45 slots after Birthday.
        /// </summary>
        public void get_RadioTelephoneNumber(out string ppwsz) { ppwsz = (string)base.PropertyGet(204, VarEnum.VT_BSTR); }
        public void get_FileAs(out string ppwsz) { ppwsz = (string)base.PropertyGet(208, VarEnum.VT_BSTR); }

        /// <summary>
        /// 432 is the slot after Save at 428, following the block order Save, Delete, Copy,
        /// Display.
        /// </summary>
        public void Delete() {
            base.Invoke(432);
        }

        public void Display() {
            base.Invoke(440);
        }

        /// <summary>
        /// get_Oid at 444 closes that block, four past Display at 440.
        /// </summary>
        public void get_Oid(out int poid) {
            // The cast to int holds because VT_I4 requests a 4-byte integer.
            poid = (int)base.PropertyGet(444, VarEnum.VT_I4);
        }
    }
}
