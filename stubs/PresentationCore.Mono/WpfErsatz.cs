// Stand-in for WPF's PresentationCore (System.Windows.Input.Cursor, Cursors.Wait, Mouse.OverrideCursor)
// under Mono, which has no PresentationCore: the services beneath the views set the wait cursor
// (omron.common.CustomCursor), so tests that run them under Mono install this first. Only the members
// CustomCursor calls, and System.Windows.Visibility, which the view models of omron.ergebnis and omron.wechselrichter name; the
// cursor set is remembered and read back, nothing is shown.
using System;
using System.Reflection;
using System.Reflection.Emit;

namespace PresentationCore.Mono
{
    /// <summary>
    /// Für Tests unter Mono, das kein PresentationCore hat: Installieren() gibt dem Prozess, wenn er
    /// PresentationCore nicht findet, eine im Speicher erzeugte Baugruppe dieses Namens mit dem
    /// Wartecursor (System.Windows.Input.Cursor, Cursors.Wait, Mouse.OverrideCursor), den
    /// omron.common.CustomCursor setzt, und System.Windows.Visibility. Vor dem ersten Aufruf von
    /// Code aufrufen, der ihn braucht.
    /// </summary>
    public static class WpfErsatz
    {
        private static Assembly s_Assembly;
        private static bool s_Installiert;

        public static void Installieren()
        {
            if (s_Installiert) return;
            s_Installiert = true;
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
                new AssemblyName(e.Name).Name == "PresentationCore" ? (s_Assembly ?? (s_Assembly = Erzeuge())) : null;
        }

        private static Assembly Erzeuge()
        {
            var name = new AssemblyName("PresentationCore") { Version = new Version(4, 0, 0, 0) };
            AssemblyBuilder ab = AppDomain.CurrentDomain.DefineDynamicAssembly(name, AssemblyBuilderAccess.Run);
            ModuleBuilder mb = ab.DefineDynamicModule("PresentationCore");

            TypeBuilder cursor = mb.DefineType("System.Windows.Input.Cursor", TypeAttributes.Public | TypeAttributes.Class);
            ConstructorBuilder ctor = cursor.DefineDefaultConstructor(MethodAttributes.Public);
            Type cursorTyp = cursor.CreateType();

            TypeBuilder cursors = mb.DefineType("System.Windows.Input.Cursors", TypeAttributes.Public | TypeAttributes.Class | TypeAttributes.Abstract | TypeAttributes.Sealed);
            Eigenschaft(cursors, "Wait", cursorTyp, true, false, cursorTyp.GetConstructor(Type.EmptyTypes));
            cursors.CreateType();

            TypeBuilder mouse = mb.DefineType("System.Windows.Input.Mouse", TypeAttributes.Public | TypeAttributes.Class | TypeAttributes.Abstract | TypeAttributes.Sealed);
            Eigenschaft(mouse, "OverrideCursor", cursorTyp, true, true, null);
            mouse.CreateType();

            EnumBuilder visibility = mb.DefineEnum("System.Windows.Visibility", TypeAttributes.Public, typeof(int));
            visibility.DefineLiteral("Visible", 0);
            visibility.DefineLiteral("Hidden", 1);
            visibility.DefineLiteral("Collapsed", 2);
            visibility.CreateType();
            return ab;
        }

        /// <summary>Statische Eigenschaft über einem Feld; mit p_Neu liefert der Getter ein neues Objekt.</summary>
        private static void Eigenschaft(TypeBuilder p_Typ, string p_Name, Type p_Wert, bool p_Get, bool p_Set, ConstructorInfo p_Neu)
        {
            FieldBuilder feld = p_Typ.DefineField("_" + p_Name, p_Wert, FieldAttributes.Private | FieldAttributes.Static);
            PropertyBuilder eigenschaft = p_Typ.DefineProperty(p_Name, PropertyAttributes.None, p_Wert, null);
            const MethodAttributes attr = MethodAttributes.Public | MethodAttributes.Static | MethodAttributes.SpecialName | MethodAttributes.HideBySig;
            MethodBuilder get = p_Typ.DefineMethod("get_" + p_Name, attr, p_Wert, Type.EmptyTypes);
            ILGenerator il = get.GetILGenerator();
            if (p_Neu != null) il.Emit(OpCodes.Newobj, p_Neu); else il.Emit(OpCodes.Ldsfld, feld);
            il.Emit(OpCodes.Ret);
            eigenschaft.SetGetMethod(get);
            if (p_Set)
            {
                MethodBuilder set = p_Typ.DefineMethod("set_" + p_Name, attr, null, new[] { p_Wert });
                il = set.GetILGenerator();
                il.Emit(OpCodes.Ldarg_0);
                il.Emit(OpCodes.Stsfld, feld);
                il.Emit(OpCodes.Ret);
                eigenschaft.SetSetMethod(set);
            }
        }
    }
}
