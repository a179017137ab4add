// Stand-in for the FastReport reporting library. 003's frm_stok_karlilik_analizli.cs only names it
// in a using line and uses none of its types, so the namespace only needs to exist.
namespace FastReport { }
