/*
 * Declares a callback type that receives a selected DateTime and returns a boolean.
 */
using System;

namespace EvtaTro.Tools.Common.UI.DevEx.Forms
{
    public delegate bool ValidateDateSelectedDelegate(DateTime selectedDateTime);
}
