' Stand-in for the maker's general library NORNERIO.Standard.
