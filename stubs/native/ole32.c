/* Stand-in for Windows' ole32.dll: CoCreateInstance hands the class id to the factory that a
 * control's stand-in set with SetClassFactory, and answers REGDB_E_CLASSNOTREG while none is set. */
#define REGDB_E_CLASSNOTREG ((int)0x80040154)

typedef int (*class_factory)(const void *clsid, void **object);

static class_factory factory;

void SetClassFactory(class_factory create)
{
    factory = create;
}

int CoCreateInstance(const void *clsid, void *outer, unsigned context, const void *iid, void **object)
{
    *object = 0;
    return factory ? factory(clsid, object) : REGDB_E_CLASSNOTREG;
}
