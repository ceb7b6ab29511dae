' Pairs one facet value with a cached Lucene filter that selects the documents holding that value,
' and counts how many of those documents also match the current search. GetFacetCount builds a
' fresh bit set from the filter for the given reader, then intersects it with the main query's
' filter.
Imports GaldeNo.Modules.Lucene.Net.Search
Imports GaldeNo.Modules.Lucene.Net.Index
Imports GaldeNo.Modules.Lucene.Net.Util

Public Class FacetValueCache

    Public Sub New(ByVal strFacetValue As String, _
                   ByVal objFilter As CachingWrapperFilter)
        FacetValue = strFacetValue
        Filter = objFilter
    End Sub

    Public Property FacetValue() As String
        Get
            Return m_FacetValue
        End Get
        Set(ByVal value As String)
            m_FacetValue = value
        End Set
    End Property
    Private m_FacetValue As String

    Public Property Filter() As CachingWrapperFilter
        Get
            Return m_Filter
        End Get
        Set(ByVal value As CachingWrapperFilter)
            m_Filter = value
        End Set
    End Property
    Private m_Filter As CachingWrapperFilter

    Private Function GetValueBitset(ByVal reader As IndexReader) As OpenBitSetDISI

        Return New OpenBitSetDISI(Filter.GetDocIdSet(reader).Iterator(), 10000000)
    End Function


    Public Function GetFacetCount(ByVal reader As IndexReader, _
                                  ByVal queryFilterOnMainQuery As Filter) As Long

        Dim facetBitSet As OpenBitSetDISI = GetValueBitset(reader)
        ' The intersection keeps only documents found in both sets. For example, facet documents
        ' {1,4,7} and query documents {4,7,9} leave {4,7}, so Cardinality returns 2.
        facetBitSet.InPlaceAnd(queryFilterOnMainQuery.GetDocIdSet(reader).Iterator())

        Return facetBitSet.Cardinality()

    End Function

End Class
