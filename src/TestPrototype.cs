/*
 * Wraps a native IL2CPP class as a Unity component. The static constructor resolves the native
 * class and its method handles. The constructors and Start then forward each call through
 * il2cpp_runtime_invoke and rethrow any native exception.
 */
using System;
using Il2CppInterop.Runtime;
using Il2CppInterop.Runtime.Runtime;
using UnityEngine;

public partial class TestPrototype : MonoBehaviour
{
	public unsafe void Start()
	{
		IL2CPP.Il2CppObjectBaseToPtrNotNull(this);
		IntPtr exception = default(IntPtr);
		IL2CPP.il2cpp_runtime_invoke(TestPrototype.NativeMethodInfoPtr_Start_Private_Void_0, IL2CPP.Il2CppObjectBaseToPtrNotNull(this), null, ref exception);
		Il2CppException.RaiseExceptionIfNecessary(exception);
	}

	/// <summary>
	/// Allocates a new native object, binds it through the pointer constructor, then runs the
	/// native parameterless constructor on it.
	/// </summary>
	public unsafe TestPrototype() : this(IL2CPP.il2cpp_object_new(Il2CppClassPointerStore<TestPrototype>.NativeClassPtr))
	{
		IntPtr exception = default(IntPtr);
		IL2CPP.il2cpp_runtime_invoke(TestPrototype.NativeMethodInfoPtr__ctor_Public_Void_0, IL2CPP.Il2CppObjectBaseToPtrNotNull(this), null, ref exception);
		Il2CppException.RaiseExceptionIfNecessary(exception);
	}

	static TestPrototype()
	{
		Il2CppClassPointerStore<TestPrototype>.NativeClassPtr = IL2CPP.GetIl2CppClass("Prototype.dll", "", "TestPrototype");
		// Initializes the native class before its method handles are fetched by token below.
		IL2CPP.il2cpp_runtime_class_init(Il2CppClassPointerStore<TestPrototype>.NativeClassPtr);
		TestPrototype.NativeMethodInfoPtr_Start_Private_Void_0 = IL2CPP.GetIl2CppMethodByToken(Il2CppClassPointerStore<TestPrototype>.NativeClassPtr, 100663297);
		TestPrototype.NativeMethodInfoPtr__ctor_Public_Void_0 = IL2CPP.GetIl2CppMethodByToken(Il2CppClassPointerStore<TestPrototype>.NativeClassPtr, 100663298);
	}

	/// <summary>
	/// Binds the wrapper to an existing native object without running the native constructor.
	/// </summary>
	public TestPrototype(IntPtr pointer) : base(pointer)
	{
	}
}
