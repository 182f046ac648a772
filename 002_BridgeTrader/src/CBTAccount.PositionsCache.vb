' Keeps one account's positions in a set of cross-linked in-memory indexes: by order number, by
' product, by account and by group order number. It also keeps per-product counts, per-account
' info and per-account-product margins. AddPosition puts one position into every index that
' applies, merging positions that share a group order number into one open position.
' RemoveByAccounts takes all positions of the given accounts back out of the same indexes, and
' Clear empties them all at once. The methods do no locking of their own.
Imports System.Collections.Generic
Imports System.Collections



Imports ElsymLogger
Imports FxBPricesInterfaces
Imports FxBPrices
Imports FxBPrices.FxBPricesLib
Imports FxBPrices.FxBPricesRemote
Imports BridgeTraderInterfaces
Imports FxBRemoting
Imports Synchronizer

Imports modBridgeTraderHelper
Imports System.Web

Partial Public Class CBTAccount
   Implements BridgeTraderInterfaces.IBTAccount

    Partial Private Class PositionsCache

        ''' <summary>
        ''' Stores the bridge trader that AddPosition attaches to each added position and to each
        ''' group open position it creates.
        ''' </summary>
        Public Sub New(ByRef s As BridgeTraderInterfaces.IBridgeTrader)
            mBridgeTrader = s
        End Sub

        ''' <summary>
        ''' Empties every index and counter together so that none keeps entries for positions the
        ''' others no longer hold. mCommonBaseCurrency is not reset, so the base currency seen
        ''' before a Clear still affects the next AddPosition.
        ''' </summary>
        Public Sub Clear() ' clear

            PositionsByOrder.Clear()
            OrderPositions.Clear()
            AllPositions.Clear()
            OpenPositionsByGroup.Clear()
            OpenPositions.Clear()

            PositionsByAccount.Clear()
            PositionsByProduct.Clear()
            ProductCount.Clear()

            SpotProductCount.Clear()
            OptionProductCount.Clear()
            AccountInfos.Clear()
            DemoAccounts.Clear()
            KnownAccounts.Clear()

            ProductMargins.Clear()
            AccountBalances.Clear()
        End Sub

        ' RemoveByAccounts nos va a servir tanto para eliminar las cuentas que ya han sido quitadas de la configuracion
        ' Como para actualizarlas (previamente eliminadas)
        Public Sub RemoveByAccounts(ByVal accounts As IEnumerable(Of String), Optional benchmarker As ElsymLogger.Benchmarker = Nothing)

            ' A null list does nothing. The position cleanup further down runs for every listed
            ' account, whether or not AccountInfos held it.
            If accounts Is Nothing Then Exit Sub

            For Each account As String In accounts

                ' Remove returns True only for an account that had info, so the other
                ' account-level maps are cleared only for such accounts.
                If AccountInfos.Remove(account) Then
                    PositionsByAccount.Remove(account)
                    DemoAccounts.Remove(account)
                    KnownAccounts.Remove(account)
                    AccountBalances.Remove(account)
                End If

            Next


            ' Matches are collected in Sr and removed from AllPositions in a second pass, because
            ' the standard .NET collections throw if changed while For Each walks them.
            Dim Sr As New List(Of IBTPosition)
            ' The HashSet gives distinct account/product keys, whose margin entries are removed
            ' after the loop.
            Dim SrRemoveDic As New HashSet(Of AccountProductKey)

            For Each position As IBTPosition In AllPositions
                Dim accountNumber As String = position.AccountNumber
                ' Contains on an IEnumerable scans the whole sequence for each position, so cost
                ' grows with positions times accounts.
                If Not accounts.Contains(accountNumber) Then Continue For
                If benchmarker IsNot Nothing Then benchmarker.Mark("RemoveByAccounts Sr")

                Try
                    Sr.Add(position)
                    ' AddPosition puts a position into the order, product and count indexes only
                    ' when its order number is nonzero, so only those entries are undone here.
                    ' Zero-order positions are only taken out of AllPositions.
                    If position.OrderNumber <> 0 Then
                        PositionsByOrder.Remove(position.OrderNumber)
                        OrderPositions.Remove(position)
                        ' Trimming gives the same key AddPosition used, so the product entries are
                        ' found.
                        Dim product As String = position.Product.Trim
                        SrRemoveDic.Add(New AccountProductKey(accountNumber, product))
                        Dim productPositions As List(Of IBTPosition) = Nothing
                        If PositionsByProduct.TryGetValue(product, productPositions) = True Then
                            productPositions.Remove(position)
                            ' Empty lists are dropped so PositionsByProduct only holds products
                            ' that still have positions.
                            If (productPositions.Count = 0) Then
                                PositionsByProduct.Remove(product)
                            End If
                        End If
                        modBridgeTraderHelper.Decrement(ProductCount, product)
                        ' Checks spot before option, as AddPosition does, so the counter
                        ' decremented is the one that was incremented.
                        If position.isSpot Then
                            modBridgeTraderHelper.Decrement(SpotProductCount, product)
                        ElseIf position.isOption = True Then
                            modBridgeTraderHelper.Decrement(OptionProductCount, product)
                        End If
                    End If
                Finally
                    If benchmarker IsNot Nothing Then benchmarker.Mark("")
                End Try

            Next

            For Each position As IBTPosition In Sr
                If benchmarker IsNot Nothing Then benchmarker.Mark("")
                Try
                    AllPositions.Remove(position)
                Finally
                    If benchmarker IsNot Nothing Then benchmarker.Mark("")
                End Try
            Next

            Dim mk As New List(Of IBTOpenPosition)

            For Each key As AccountProductKey In SrRemoveDic
                ProductMargins.Remove(key)
            Next

            ' Open positions are matched by their own AccountNumber, copied from the first
            ' position of the group. Their removal from OpenPositions is deferred through mk for
            ' the same enumeration reason as Sr.
            For Each openPosition As IBTOpenPosition In OpenPositions
                Dim accountNumber As String = openPosition.AccountNumber
                If Not accounts.Contains(accountNumber) Then Continue For
                mk.Add(openPosition)
                OpenPositionsByGroup.Remove(openPosition.GroupOrderNumber)
            Next
            For Each openPosition As IBTOpenPosition In mk
                OpenPositions.Remove(openPosition)
            Next

        End Sub

        ''' <summary>
        ''' Wraps the single account in a one-element array.
        ''' </summary>
        Public Sub RemoveByAccount(ByVal account As String, Optional benchmarker As ElsymLogger.Benchmarker = Nothing)

            RemoveByAccounts(New String() {account}, benchmarker)

        End Sub

        Public Sub AddPosition(ByRef position As IBTPosition)

            ' The implicit conversion needs the position to be a CBTPosition; any other
            ' IBTPosition raises an InvalidCastException.
            Dim btPosition As CBTPosition = position
            btPosition.BTL = mBridgeTrader

            ' Tracks whether all added positions share one base currency. The first sets it, for
            ' example "USD"; a later "EUR" sets it to empty, and it stays empty after that.
            If mCommonBaseCurrency Is Nothing Then
                mCommonBaseCurrency = position.BaseCurrency
            ElseIf mCommonBaseCurrency <> position.BaseCurrency Then
                mCommonBaseCurrency = ""
            End If

            ' Positions with order number 0 skip the order, group, product and margin bookkeeping
            ' and are recorded only per account and in AllPositions.
            If position.OrderNumber <> 0 Then

                Dim product As String = position.Product.Trim

                OrderPositions.Add(position)
                ' The indexer replaces an earlier position with the same order number, while
                ' OrderPositions.Add keeps both.
                PositionsByOrder(position.OrderNumber) = position

                If position.GroupOrderNumber > 0 Then

                    Dim openPosition As IBTOpenPosition = Nothing
                    ' The first position of a group is copied by an XML round trip into a separate
                    ' CBTOpenPosition whose OrderNumber becomes the group number. Later positions
                    ' add their quantities to it, so quantities of 100 and 50 give 150.
                    If OpenPositionsByGroup.TryGetValue(position.GroupOrderNumber, openPosition) = False Then

                        openPosition = modBridgeTraderHelper.DeserializeXmlSerializer(modBridgeTraderHelper.SerializeXmlSerializer(position, GetType(CBTOpenPosition)), GetType(CBTOpenPosition))

                        DirectCast(openPosition, CBTOpenPosition).BTL = mBridgeTrader
                        openPosition.OrderNumber = position.GroupOrderNumber

                        OpenPositions.Add(openPosition)
                        OpenPositionsByGroup(position.GroupOrderNumber) = openPosition
                    Else
                        openPosition.Quantity += position.Quantity
                        openPosition.StopQuantityAvailable += position.StopQuantityAvailable
                        openPosition.LimitQuantityAvailable += position.LimitQuantityAvailable
                    End If

                End If

                modBridgeTraderHelper.Increment(ProductCount, product)
                If position.isSpot Then
                    modBridgeTraderHelper.Increment(SpotProductCount, product)
                    ' Spot positions get no expiry. Options take alt_expireDateStr when
                    ' expireDateStr is empty, and alt_expireDateStr is then cleared for every
                    ' ordered position.
                    btPosition.expireDateStr = String.Empty
                ElseIf position.isOption Then
                    modBridgeTraderHelper.Increment(OptionProductCount, product)
                    If String.IsNullOrEmpty(btPosition.expireDateStr) Then
                        btPosition.expireDateStr = btPosition.alt_expireDateStr
                    End If
                End If
                btPosition.alt_expireDateStr = String.Empty

                modBridgeTraderHelper.AddToCollection(PositionsByProduct, product, position)

                Dim key As New AccountProductKey(position.AccountNumber, product)
                ' Only the first position per account and product supplies the margin, parsed with
                ' 0.0 as the fallback. product_margin is blanked on each position afterwards.
                If Not ProductMargins.ContainsKey(key) Then
                    ProductMargins.Add(key, modBridgeTraderHelper.ParseDouble(btPosition.product_margin, 0.0R))
                End If
                btPosition.product_margin = String.Empty

            End If

            ' The first position of an account supplies the AccountBalanceSnapshot and demo flag.
            ' Later positions of that account get these account-level fields zeroed or blanked, so
            ' the values are held only by the snapshot.
            If Not AccountInfos.ContainsKey(position.AccountNumber) Then
                AccountInfos.Add(position.AccountNumber, New AccountBalanceSnapshot(btPosition))
                If btPosition.isDemo Then
                    DemoAccounts.Add(position.AccountNumber)
                End If
                KnownAccounts.Add(position.AccountNumber)
            Else
                btPosition.isDemoInt = 0
                btPosition.TotalInitialMargin = 0
                btPosition.CreditLine = 0
                btPosition.multiplierStr = String.Empty
                btPosition.EndBalance = 0
            End If

            ' Every position, with or without an order number, ends up in PositionsByAccount and
            ' AllPositions.
            modBridgeTraderHelper.AddByAccount(PositionsByAccount, position)
            AllPositions.Add(position)

        End Sub

    End Class


End Class
