/*
 * Marshals reflection-based property reads and writes on any object onto the thread owned by the
 * ISynchronizeInvoke given at construction. The public generic methods box their value and pass it
 * to protected workers. When InvokeRequired is true, a worker invokes the matching public method
 * through a delegate on the owning thread; that call re-enters the worker with InvokeRequired
 * false, and reflection does the work there. Writes happen only when the value's runtime type is
 * assignable to the property type, and reads only when the caller's seed value's type is.
 * Exceptions are swallowed, so a failure leaves the target or the ref value unchanged.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Reflection;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;


namespace TestEngine {

/// <summary>
/// Thread safe Delegate to set or get form control propertys.
/// Use ProjectData.SetProjectError() and ProjectData.ClearProjectError() to avoid common error handling expections.
/// </summary>
public class ThreadSafePropertySetter
{

    #region Variables
    /// <summary>
    /// Decides whether a call must be marshalled and carries out the marshalling; it is assigned
    /// only in the constructor.
    /// </summary>
    private ISynchronizeInvoke syncObject;

    #endregion //Variables

    #region Constructor

    [MethodImpl(MethodImplOptions.NoInlining)]
    public ThreadSafePropertySetter(ISynchronizeInvoke syncInvokeObject)
    {
        syncObject = syncInvokeObject;
    }		
	
	
    #endregion //Constructor

    #region Helper Functions

    /// <summary>
    /// Matches SetCtrlProperty&lt;object&gt;, so the worker can marshal a call to it through
    /// ISynchronizeInvoke.Invoke.
    /// </summary>
    private delegate void SetPropertyDelegate(object ctrl, string propName, object propvalue);

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void SetCtrlProperty<T>(object ctrl, string propName, T propValue)
    {
        // Boxes propValue, so the worker checks the boxed runtime type, not T, against the
        // property type.
        this.SetObjectProperty(ctrl, propName, propValue);
    }

    /// <summary>
    /// Matches GetCtrlProperty&lt;object&gt;; Invoke writes the by-ref argument back into its
    /// argument array, which is how a marshalled read returns its result.
    /// </summary>
    private delegate void GetPropertyDelegate(object ctrl, string propName, ref object propvalue);

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void GetCtrlProperty<T>(object ctrl, string propName, ref T propValue)
    {
        // The incoming value acts as a seed: the worker reads only when it is non-null and its
        // type fits the property, for example "" for a string Text property.
        object value = propValue;
        this.GetObjectProperty(ctrl, propName, ref value);
        // Unboxes whatever the worker left, which is the original seed when nothing was read.
        propValue = (T)value;
    }
	
    [MethodImpl(MethodImplOptions.NoInlining)]
    protected void SetObjectProperty(object control, string propertyName, object propertyValue)
    {
        // A null value counts as nothing to do, so a property cannot be cleared through this path.
        if ((control == null) | string.IsNullOrEmpty(propertyName) | (propertyValue == null))
        {
            return;
        }

        try
        {
            if (syncObject.InvokeRequired)
            {
                if (!Information.IsNothing(syncObject))
                {
                    // Runs SetCtrlProperty<object> on the owning thread, which calls this method
                    // again with InvokeRequired now false.
                    syncObject.Invoke(new SetPropertyDelegate(SetCtrlProperty<object>), new object[] { control, propertyName, propertyValue });
                }
                return;
            }
            else
            {
                //https://msdn.microsoft.com/en-us/library/8zzah43h(v=vs.110).aspx
                PropertyInfo propertyInfo = control.GetType().GetProperty(propertyName);

                // GetProperty by name finds only public properties, so an unknown name ends
                // without a write.
                if (propertyInfo != null)
                {
                    if (propertyValue == null)
                    {
                        propertyInfo.SetValue(control, null, null);
                    }
                    else
                    {
                        // No conversion is attempted: for example, an int passed for a string
                        // property fails this test and is skipped.
                        if (propertyInfo.PropertyType.IsAssignableFrom(propertyValue.GetType()))
                        {
                            propertyInfo.SetValue(control, propertyValue, null);
                        }
                    }
                }
            }
		


        }
        catch (Exception ex)
        {
            // Records the exception in the Visual Basic runtime's project error state and clears
            // it at once, so the caller sees no error and the property keeps its old value.
            ProjectData.SetProjectError(ex);
            Exception SyncIgnoreExpection = ex;
            ProjectData.ClearProjectError();
        }

    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    protected void GetObjectProperty(object control, string propertyName, ref object propertyValue)
    {

        try
        {
            if (syncObject.InvokeRequired)
            {
                if (!Information.IsNothing(syncObject))
                {
                    // The seed travels as args[2], and after Invoke returns args[2] holds what the
                    // marshalled GetCtrlProperty<object> wrote back.
                    object[] args = new object[] { control, propertyName, propertyValue };
                    syncObject.Invoke(new GetPropertyDelegate(GetCtrlProperty<object>), args);
                    propertyValue = args[2];
                }
                return;
            }
            else
            {

                // Unlike in the setter, these checks run only on the owning thread, after any
                // marshalling.
                if ((control == null) | string.IsNullOrEmpty(propertyName) | propertyValue == null)
                {
                    return;
                }




                //https://msdn.microsoft.com/en-us/library/8zzah43h(v=vs.110).aspx
                PropertyInfo propertyInfo = control.GetType().GetProperty(propertyName);

                if (propertyInfo != null)
                {
                    if (propertyValue == null)
                    {
                        propertyValue = propertyInfo.GetValue(control, null);
                    }
                    else
                    {
                        // For example, a seed of 0 for a string property fails this test and the 0
                        // stays in place.
                        if (propertyInfo.PropertyType.IsAssignableFrom(propertyValue.GetType()))
                        {
                            propertyValue = propertyInfo.GetValue(control, null);
                        }
                    }
                }
            }

        }
        catch (Exception ex)
        {
            // Swallowed as in the setter, so propertyValue keeps the seed.
            ProjectData.SetProjectError(ex);
            Exception SyncIgnoreExpection = ex;
            ProjectData.ClearProjectError();

        }
    }
#endregion //Helper Functions

}

}
