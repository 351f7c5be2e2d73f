namespace Adressen.cls
{
    internal record LoadContactsResult(System.Collections.Generic.List<Contact> Contacts, System.Collections.Generic.Dictionary<string, string> GroupMap);
}
