// STAND-IN: small working replacements for the outside ICall callback library and the
// CopyableMessageBox dialog, written from the callers in this repository only.
using System;
using System.Reflection;
using System.Windows.Forms;

namespace ICall.ICaller
{
    /// <summary>Calls a public instance method by name through reflection.</summary>
    public class ICallBack
    {
        private readonly object target;
        private readonly string methodName;

        public ICallBack(object target, string methodName) { this.target = target; this.methodName = methodName; }

        /// <summary>By-reference arguments are written back into args; the method's result is returned.</summary>
        public object Invoke(object[] args)
        {
            MethodInfo method = target.GetType().GetMethod(methodName, BindingFlags.Public | BindingFlags.Instance);
            return method.Invoke(target, args);
        }
    }
}

public enum CopyableMessageBoxButtons { OK }

public enum CopyableMessageBoxIcon { Stop }

/// <summary>Stands in for the copyable dialog with a plain modal message box.</summary>
public static class CopyableMessageBox
{
    public static int Show(string message, string caption, CopyableMessageBoxButtons buttons, CopyableMessageBoxIcon icon)
    {
        return (int)MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Stop);
    }
}
