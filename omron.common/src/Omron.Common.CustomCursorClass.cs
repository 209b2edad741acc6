/*
 * Sets an application-wide mouse cursor override on construction and clears it to null on Dispose,
 * so a using block around DoWaitCursor shows the wait cursor meanwhile.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;

namespace omron.common {
    public sealed class CustomCursor : IDisposable {

        public CustomCursor(Cursor changeToCursor) {
            Mouse.OverrideCursor = changeToCursor;
        }

        public void Dispose() {
            Mouse.OverrideCursor = null;
        }

        public static CustomCursor DoWaitCursor { get { return new CustomCursor(Cursors.Wait); } }

    } //class
} //ns
